using System.Runtime.InteropServices;
namespace ValdaNex
{
  [Guid("E5A94E82-AA68-4DC2-830E-45E3AE31ECBF")]
  public enum ProcessorUsage
  {
    /// <summary>
    /// Numbering starts at 1, so the default value 0 matches no named member.
    /// </summary>
    BWMinimum = 1,
    BWNormal = 2,
    BWHigh = 3,
    BWMaximum = 4
  }
}
