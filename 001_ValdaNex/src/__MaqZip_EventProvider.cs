using System;
using System.Reflection;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using Microsoft.Win32;
using System.Runtime.InteropServices.ComTypes;
using System.Security;
using System.Threading;
using System.Collections;
namespace ValdaNex
{
	internal sealed partial class __MaqZip_EventProvider : __MaqZip_Event, IDisposable
	{
		/// <summary>
		/// Set once in the constructor from the object passed in; Init uses it only to locate the
		/// connection point, and nothing here releases it.
		/// </summary>
		private IConnectionPointContainer m_ConnectionPointContainer;

		/// <summary>
		/// Holds one sink helper per successful add call, in subscription order; it is null before
		/// the first add and again after the last helper is removed, which the remove methods check
		/// before searching.
		/// </summary>
		private ArrayList m_aEventSinkHelpers;

		/// <summary>
		/// Null doubles as the not-yet-connected flag: each add method calls Init when it sees
		/// null, and a remove that empties the list releases it and sets it back to null.
		/// </summary>
		private IConnectionPoint m_ConnectionPoint;

		/// <summary>
		/// Called only under the lock and only when the connection point is null; it always starts
		/// a fresh empty helper list.
		/// </summary>
		private void Init()
		{
			Guid riid = typeof(__MaqZip).GUID;
			// If the component does not expose this interface, the connection point may come back
			// null and the following Advise fails.
			m_ConnectionPointContainer.FindConnectionPoint(ref riid, out m_ConnectionPoint);
			m_aEventSinkHelpers = new ArrayList();
		}

		public void add_Progress(__MaqZip_ProgressEventHandler val)
		{
			// Locking on this makes the list and the connection point change together, and the
			// finally block releases the lock even when Init or Advise throws.
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				// Advise writes the cookie that Unadvise needs later straight into the helper's
				// field; if Advise throws, the helper never reaches the list.
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				// Each helper carries just this one handler, so adding the same delegate twice
				// creates two helpers with two separate Advise registrations.
				obj.m_ProgressDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_Progress(__MaqZip_ProgressEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				// A null list means nothing is subscribed, so removal does nothing; the same holds
				// when no helper matches val.
				if (m_aEventSinkHelpers != null)
				{
					// count is read before RemoveAt and covers helpers of every event kind.
					// Example: one Progress and one Finished helper give count 2, so removing the
					// Progress one keeps the connection point open; a single helper gives count 1
					// and triggers the release below.
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							// Delegate.Equals compares target and method, so an equal delegate
							// built separately still matches; only the first match is removed,
							// leaving any duplicates for later calls.
							if (sinkHelper.m_ProgressDelegate != null && sinkHelper.m_ProgressDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								// The helper leaves the list before Unadvise runs, so if Unadvise
								// throws the helper is already gone from the list.
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									// With no helpers left, the connection point is released and
									// both fields are reset, so the next add of any event goes
									// through Init again.
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_Finished(__MaqZip_FinishedEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				// Only the Finished slot is set, so this helper's other delegate fields stay null
				// and the remove methods for other events skip it.
				obj.m_FinishedDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_Finished(__MaqZip_FinishedEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							// The null check skips helpers made for other events, whose Finished
							// slot was never set.
							if (sinkHelper.m_FinishedDelegate != null && sinkHelper.m_FinishedDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_CreatingDir(__MaqZip_CreatingDirEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				// All event kinds share one connection point and one helper list, so this add
				// reuses them when another event is already subscribed.
				obj.m_CreatingDirDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_CreatingDir(__MaqZip_CreatingDirEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							// The search runs from index 0 upward and stops at the first match or
							// when index reaches the pre-removal count.
							if (sinkHelper.m_CreatingDirDelegate != null && sinkHelper.m_CreatingDirDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_Errorcode(__MaqZip_ErrorcodeEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				// If Init ran and Advise then failed, the connection point stays set with an empty
				// list, and later adds reuse it without calling Init.
				obj.m_ErrorcodeDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_Errorcode(__MaqZip_ErrorcodeEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							if (sinkHelper.m_ErrorcodeDelegate != null && sinkHelper.m_ErrorcodeDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_SystemErrorCode(__MaqZip_SystemErrorCodeEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				obj.m_SystemErrorCodeDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_SystemErrorCode(__MaqZip_SystemErrorCodeEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							if (sinkHelper.m_SystemErrorCodeDelegate != null && sinkHelper.m_SystemErrorCodeDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									// The container field is left untouched here, so a later Init
									// can look the connection point up again through it.
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_SplitZipFileProgress(__MaqZip_SplitZipFileProgressEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				obj.m_SplitZipFileProgressDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_SplitZipFileProgress(__MaqZip_SplitZipFileProgressEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							if (sinkHelper.m_SplitZipFileProgressDelegate != null && sinkHelper.m_SplitZipFileProgressDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void add_ZipFileInformation(__MaqZip_ZipFileInformationEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_ConnectionPoint == null)
				{
					Init();
				}
				__MaqZip_SinkHelper obj = new __MaqZip_SinkHelper();
				m_ConnectionPoint.Advise(obj, out obj.m_dwCookie);
				// Holding the lock across Init, Advise and Add keeps a concurrent remove from
				// releasing the connection point between finding it and registering this helper.
				obj.m_ZipFileInformationDelegate = val;
				m_aEventSinkHelpers.Add(obj);
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public void remove_ZipFileInformation(__MaqZip_ZipFileInformationEventHandler val)
		{
			Monitor.Enter(this);
			try
			{
				if (m_aEventSinkHelpers != null)
				{
					int count = m_aEventSinkHelpers.Count;
					int index = 0;
					if (index < count)
					{
						while (true)
						{
							__MaqZip_SinkHelper sinkHelper = (__MaqZip_SinkHelper) m_aEventSinkHelpers[index];
							if (sinkHelper.m_ZipFileInformationDelegate != null && sinkHelper.m_ZipFileInformationDelegate.Equals(val))
							{
								m_aEventSinkHelpers.RemoveAt(index);
								m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
								if (count <= 1)
								{
									Marshal.ReleaseComObject(m_ConnectionPoint);
									m_ConnectionPoint = null;
									m_aEventSinkHelpers = null;
								}
								break;
							}
							index += 1;
							if (index >= count)
							{
								break;
							}
						}
					}
				}
			}
			finally
			{
				Monitor.Exit(this);
			}
		}

		public __MaqZip_EventProvider(object unknown)
		{
			// The cast throws InvalidCastException at construction if the object lacks
			// IConnectionPointContainer; no connection point is looked up until the first add.
			m_ConnectionPointContainer = (IConnectionPointContainer) unknown;
		}

		public void Dispose()
		{
			// Invoking the virtual object.Finalize through reflection dispatches to this
			// instance's most derived override, so any finalizer the type declares runs now;
			// SuppressFinalize then keeps the collector from running it again.
			typeof(object).GetMethod("Finalize", BindingFlags.Instance | BindingFlags.NonPublic).Invoke(this, null);
			GC.SuppressFinalize(this);
		}
	}
}
