using System.Runtime.InteropServices;

namespace ValdaNex {
	/// <summary>
	/// Managed events of the component, one per member of __MaqZip. The ComEventInterface
	/// attribute registers __MaqZip_EventProvider as the class that advises sinks for them.
	/// </summary>
	[ComEventInterface(typeof(__MaqZip), typeof(__MaqZip_EventProvider))]
	[TypeLibType(TypeLibTypeFlags.FHidden)]
	[ComVisible(false)]
	public interface __MaqZip_Event {
		event __MaqZip_ProgressEventHandler Progress;

		event __MaqZip_FinishedEventHandler Finished;

		event __MaqZip_CreatingDirEventHandler CreatingDir;

		event __MaqZip_ErrorcodeEventHandler Errorcode;

		event __MaqZip_SystemErrorCodeEventHandler SystemErrorCode;

		event __MaqZip_SplitZipFileProgressEventHandler SplitZipFileProgress;

		event __MaqZip_ZipFileInformationEventHandler ZipFileInformation;
	}
}
