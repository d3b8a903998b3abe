/*
 * Tests build the provider the way the runtime would, by creating the attribute's EventProvider
 * over the control. They pack files from a fresh folder and record each callback in calls, in
 * order, then compare that record after each ZipCompress.
 */
using System;
using System.Collections.Generic;
using System.IO;
using System.Runtime.InteropServices;
using Xunit;

namespace ValdaNex.Tests {
	/// <summary>
	/// The event job: handlers added through __MaqZip_Event reach the component's callbacks by way
	/// of the provider that its ComEventInterface attribute names, as the runtime joins them.
	/// </summary>
	public class EventProviderTests {
		private readonly AxValdaNex.AxMaqZip control = new AxValdaNex.AxMaqZip();
		private readonly __MaqZip_Event events;
		/// <summary>
		/// A Guid-named folder gives each test instance its own files.
		/// </summary>
		private readonly string folder = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString());
		private readonly List<string> calls = new List<string>();

		public EventProviderTests() {
			ComEventInterfaceAttribute attribute = (ComEventInterfaceAttribute) Attribute.GetCustomAttribute(typeof(__MaqZip_Event), typeof(ComEventInterfaceAttribute));
			events = (__MaqZip_Event) Activator.CreateInstance(attribute.EventProvider, control);
			Directory.CreateDirectory(folder);
			File.WriteAllText(Path.Combine(folder, "id.txt"), "7");
			File.WriteAllText(Path.Combine(folder, "PDA Access.mdb"), "mdb");
		}

		private bool Pack(string files) {
			return control.ZipCompress(folder, files, folder, "TraspasoPDA.agc", "");
		}

		[Fact]
		public void Handlers_receive_the_callbacks_until_removed() {
			__MaqZip_ProgressEventHandler progress = (ref int position) => calls.Add("Progress " + position);
			events.Progress += progress;
			events.Finished += () => calls.Add("Finished");

			// With two files the test expects Progress at 50 and 100, then Finished.
			Assert.True(Pack("id.txt \"PDA Access.mdb\""));
			Assert.Equal(new[] { "Progress 50", "Progress 100", "Finished" }, calls);

			calls.Clear();
			// The Finished sink stays advised, so only Finished is recorded afterwards.
			events.Progress -= progress;
			Assert.True(Pack("id.txt"));
			Assert.Equal(new[] { "Finished" }, calls);
		}

		[Fact]
		public void By_ref_values_written_by_a_handler_flow_back() {
			// Each handler gets its own sink, and the test expects them to run in the order added,
			// so the second handler sees -100.
			events.Progress += (ref int position) => position = -position;
			events.Progress += (ref int position) => calls.Add("Progress " + position);
			events.Errorcode += (ref int code, ref string description) => description = "handled";
			events.Errorcode += (ref int code, ref string description) => calls.Add("Errorcode " + description);

			Assert.True(Pack("id.txt"));
			// A missing file fails the call and raises Errorcode.
			Assert.False(Pack("missing.txt"));
			Assert.Equal(new[] { "Progress -100", "Errorcode handled" }, calls);
		}

		[Fact]
		public void A_handler_added_twice_needs_two_removes() {
			__MaqZip_FinishedEventHandler finished = () => calls.Add("Finished");
			// Removing before any add finds no list and does nothing.
			events.Finished -= finished;
			events.Finished += finished;
			events.Finished += finished;
			// One remove detaches only the first of the two sinks, so Finished is still recorded
			// once.
			events.Finished -= finished;

			Assert.True(Pack("id.txt"));
			Assert.Equal(new[] { "Finished" }, calls);
		}
	}
}
