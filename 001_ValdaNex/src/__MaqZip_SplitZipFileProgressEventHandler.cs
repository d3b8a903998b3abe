/*
 * Delegate matching SplitZipFileProgress; ProgressValue is by reference and marshaled both ways.
 */
using System.Runtime.InteropServices;

namespace ValdaNex {
	[ComVisible(false)]
	public delegate void __MaqZip_SplitZipFileProgressEventHandler([In][Out] ref int ProgressValue);
}
