using System.Runtime.InteropServices;

namespace ValdaNex {
	/// <summary>
	/// Both arguments are by-ref, mirroring DispId 5, so writes flow back.
	/// </summary>
	[ComVisible(false)]
	public delegate void __MaqZip_SystemErrorCodeEventHandler([In][Out] ref int Errorcode, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string Description);
}
