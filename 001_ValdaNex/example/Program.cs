using System;
using System.Runtime.InteropServices;

namespace ValdaNex.Ejemplo {
	/// <summary>
	/// Handles the component's events through ValdaNex while it packs the files named on the
	/// command line into Ejemplo.agc. It does the host's part that the runtime does for a COM
	/// object: it creates, for the control, the provider that __MaqZip_Event's ComEventInterface
	/// attribute names.
	/// </summary>
	public static class Program {
		public static void Main(string[] args) {
			AxValdaNex.AxMaqZip control = new AxValdaNex.AxMaqZip();
			ComEventInterfaceAttribute attribute = (ComEventInterfaceAttribute) Attribute.GetCustomAttribute(typeof(__MaqZip_Event), typeof(ComEventInterfaceAttribute));
			__MaqZip_Event events = (__MaqZip_Event) Activator.CreateInstance(attribute.EventProvider, control);

			__MaqZip_ProgressEventHandler progress = (ref int position) => Console.WriteLine("Progress " + position);
			events.Progress += progress;
			events.Finished += () => Console.WriteLine("Finished");

			string files = "\"" + string.Join("\" \"", args) + "\"";
			string folder = Environment.CurrentDirectory;
			Console.WriteLine("ZipCompress: " + control.ZipCompress(folder, files, folder, "Ejemplo.agc", ""));

			// Removing the last handler of all would release the connection point as a COM object,
			// which Mono refuses for this managed one; Finished stays.
			events.Progress -= progress;
			Console.WriteLine("Progress handler removed");
			Console.WriteLine("ZipCompress: " + control.ZipCompress(folder, files, folder, "Ejemplo.agc", ""));
		}
	}
}
