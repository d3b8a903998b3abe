/*
 * Delegate with the same fourteen by-reference arguments as ZipFileInformation, kept out of COM.
 */
using System.Runtime.InteropServices;

namespace ValdaNex {
	/// <summary>
	/// Both strings travel as BSTR in and out, so a FileName or ZipCRC32 set by a handler is
	/// returned.
	/// </summary>
	[ComVisible(false)]
	public delegate void __MaqZip_ZipFileInformationEventHandler([In][Out][MarshalAs(UnmanagedType.BStr)] ref string FileName, [In][Out] ref int ZipDay, [In][Out] ref int ZipMonth, [In][Out] ref int ZipYear, [In][Out] ref int ZipHour, [In][Out] ref int ZipMinute, [In][Out] ref int ZipSecond, [In][Out][MarshalAs(UnmanagedType.BStr)] ref string ZipCRC32, [In][Out] ref int ZipSignature, [In][Out] ref int ZipVersion, [In][Out] ref int ZipCompressedSize, [In][Out] ref int ZipUncompressedSize, [In][Out] ref int ZipRatio, [In][Out] ref int ZipCompressionType);
}
