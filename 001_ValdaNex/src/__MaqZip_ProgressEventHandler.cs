/*
 * Delegate matching Progress; Position is by reference, so a handler may change it.
 */
using System.Runtime.InteropServices;

namespace ValdaNex {
	[ComVisible(false)]
	public delegate void __MaqZip_ProgressEventHandler([In][Out] ref int Position);
}
