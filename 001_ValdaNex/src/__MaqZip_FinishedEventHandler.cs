/*
 * Delegate with no arguments matching Finished, hidden from COM by ComVisible(false).
 */
using System.Runtime.InteropServices;

namespace ValdaNex {
	[ComVisible(false)]
	public delegate void __MaqZip_FinishedEventHandler();
}
