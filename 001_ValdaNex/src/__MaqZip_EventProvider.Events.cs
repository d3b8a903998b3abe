/*
 * Explicit implementations of the event interface route each += and -= to the provider's add_ or
 * remove_ method of the same event. Those methods lock the provider and advise or unadvise one
 * sink per handler on the component's connection point. Because the implementations are explicit,
 * these events can only be reached through a __MaqZip_Event reference, which is how the example
 * and the tests obtain the provider.
 */
namespace ValdaNex {
	/// <summary>
	/// Maps each event of __MaqZip_Event onto the provider's add_ and remove_ methods.
	/// </summary>
	internal sealed partial class __MaqZip_EventProvider {
		event __MaqZip_ProgressEventHandler __MaqZip_Event.Progress {
			add { add_Progress(value); }
			remove { remove_Progress(value); }
		}

		event __MaqZip_FinishedEventHandler __MaqZip_Event.Finished {
			add { add_Finished(value); }
			remove { remove_Finished(value); }
		}

		event __MaqZip_CreatingDirEventHandler __MaqZip_Event.CreatingDir {
			add { add_CreatingDir(value); }
			remove { remove_CreatingDir(value); }
		}

		event __MaqZip_ErrorcodeEventHandler __MaqZip_Event.Errorcode {
			add { add_Errorcode(value); }
			remove { remove_Errorcode(value); }
		}

		event __MaqZip_SystemErrorCodeEventHandler __MaqZip_Event.SystemErrorCode {
			add { add_SystemErrorCode(value); }
			remove { remove_SystemErrorCode(value); }
		}

		event __MaqZip_SplitZipFileProgressEventHandler __MaqZip_Event.SplitZipFileProgress {
			add { add_SplitZipFileProgress(value); }
			remove { remove_SplitZipFileProgress(value); }
		}

		event __MaqZip_ZipFileInformationEventHandler __MaqZip_Event.ZipFileInformation {
			add { add_ZipFileInformation(value); }
			remove { remove_ZipFileInformation(value); }
		}
	}
}
