using System.Runtime.InteropServices;

namespace ValdaNex {
	/// <summary>
	/// Both arguments are by-ref, mirroring DispId 4, so writes flow back.
	/// </summary>
	[ComVisible(false)]
	public delegate void __MaqZip_ErrorcodeEventHandler([In][Out] ref int Errorcode, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string Errordescription);
}
