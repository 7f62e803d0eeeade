/*
 * Bridges COM connection-point events to .NET delegates. Each provider keeps an object cast to
 * IConnectionPointContainer, looks up one connection point by a fixed IID only when needed, and
 * keeps a list of sink helpers, one per Advise call, each holding the cookie that Unadvise needs
 * later. In the application provider, adding a handler connects on first use, advises a new sink
 * and stores the handler on it. Removing a handler unadvises its sink and releases the connection
 * point once the last sink is gone. Dispose unadvises every remaining sink, and all changes to the
 * shared fields happen under lock(this).
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;

namespace RalriLia
{
	// wrapper class that implements the interface _IDocumentsEvents_Event.
	// Advise() and Unadvise() methods, so no further logic is necessary to be able to receive and event
	internal sealed partial class _IDocumentsEvents_EventProvider : _IDocumentsEvents_Event, IDisposable
	{
		// variables
		IConnectionPointContainer m_ConnectionPointContainer;
		/// <summary>
		/// Sinks currently advised on m_ConnectionPoint; Init creates this list and every release
		/// path sets it to null together with the connection point.
		/// </summary>
		System.Collections.ArrayList m_aEventSinkHelpers;
		/// <summary>
		/// Null until the first add and again after the last remove or Dispose; a null value is
		/// what makes the next add call Init.
		/// </summary>
		IConnectionPoint m_ConnectionPoint;

		// methods
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			Guid tmpIID;
			// The IID chooses which outgoing interface's connection point the container hands
			// back.
			tmpIID = new Guid(new byte[] { 0xD7, 0x19, 0xD2, 0x91, 0x56, 0x0F, 0xD3, 0x11, 0xBD, 0x73, 0x00, 0x50, 0x04, 0x00, 0x40, 0x5B });
			m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			// A new list each time, because releasing the connection point discards the old one by
			// setting it to null.
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public _IDocumentsEvents_EventProvider(Object RCWConnectionContainer)
		{
			// The argument must implement IConnectionPointContainer or this cast throws
			// InvalidCastException; no connection is looked up here.
			m_ConnectionPointContainer = (IConnectionPointContainer)RCWConnectionContainer;
		}

		private void ReleaseConnectionPoint()
		{
			lock (this)
			{
				// Nothing to undo when no handler was ever added or the last one was already
				// removed.
				if (m_ConnectionPoint == null) return;
				int iCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < iCount; i++)
				{
					_IDocumentsEvents_SinkHelper eventSinkHelper = (_IDocumentsEvents_SinkHelper)m_aEventSinkHelpers[i];
					// Each sink was advised on its own, so each cookie is unadvised before the
					// connection point itself is released.
					m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
				}
				Marshal.ReleaseComObject(m_ConnectionPoint);
				m_ConnectionPoint = null;
				m_aEventSinkHelpers = null;
			}
		}

		public void Dispose()
		{
			this.ReleaseConnectionPoint();
			// Tells the GC that finalization is not needed after an explicit release.
			GC.SuppressFinalize(this);
		}
	}
	// wrapper class that implements the interface _IDocumentEvents_Event.
	// Advise() and Unadvise() methods, so no further logic is necessary to be able to receive and event
	internal sealed partial class _IDocumentEvents_EventProvider : _IDocumentEvents_Event, IDisposable
	{
		// variables
		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		// methods
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			Guid tmpIID;
			// Same pattern as the documents provider, but this IID connects to a different event
			// interface.
			tmpIID = new Guid(new byte[] { 0xD9, 0x19, 0xD2, 0x91, 0x56, 0x0F, 0xD3, 0x11, 0xBD, 0x73, 0x00, 0x50, 0x04, 0x00, 0x40, 0x5B });
			m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}

		public _IDocumentEvents_EventProvider(Object RCWConnectionContainer)
		{
			m_ConnectionPointContainer = (IConnectionPointContainer)RCWConnectionContainer;
		}

		private void ReleaseConnectionPoint()
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) return;
				int iCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < iCount; i++)
				{
					_IDocumentEvents_SinkHelper eventSinkHelper = (_IDocumentEvents_SinkHelper)m_aEventSinkHelpers[i];
					m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
				}
				Marshal.ReleaseComObject(m_ConnectionPoint);
				m_ConnectionPoint = null;
				m_aEventSinkHelpers = null;
			}
		}

		public void Dispose()
		{
			// A second Dispose does nothing, because the release finds m_ConnectionPoint already
			// null.
			this.ReleaseConnectionPoint();
			GC.SuppressFinalize(this);
		}
	}
	// wrapper class that implements the interface _IApplicationEvents_Event.
	// Advise() and Unadvise() methods, so no further logic is necessary to be able to receive and event
	internal sealed partial class _IApplicationEvents_EventProvider : _IApplicationEvents_Event, IDisposable
	{
		// variables
		IConnectionPointContainer m_ConnectionPointContainer;
		System.Collections.ArrayList m_aEventSinkHelpers;
		IConnectionPoint m_ConnectionPoint;

		// methods
		private void Init()
		{
			IConnectionPoint tmpConnectionPoint = null;
			Guid tmpIID;
			tmpIID = new Guid(new byte[] { 0x37, 0xEA, 0xAA, 0x39, 0x1F, 0xF7, 0xD2, 0x11, 0xBD, 0x59, 0x00, 0x50, 0x04, 0x00, 0x40, 0x5B });
			m_ConnectionPointContainer.FindConnectionPoint(ref tmpIID, out tmpConnectionPoint);
			m_ConnectionPoint = tmpConnectionPoint;
			m_aEventSinkHelpers = new System.Collections.ArrayList();
		}
		// Wrapper methods for the event source interface
		// Add and Remove methods for each event defined in the source interface
		public void add_OnInteractiveChange(_IApplicationEvents_OnInteractiveChangeEventHandler eventHandler)
		{
			// Every add advises a new sink, so adding the same handler twice yields two sinks, two
			// cookies and two list entries.
			lock (this)
			{
				// The first add after construction, after the last remove, or after Dispose looks
				// the connection point up again.
				if (m_ConnectionPoint == null) Init();
				_IApplicationEvents_SinkHelper eventSinkHelper = new _IApplicationEvents_SinkHelper();
				int dwCookie = 0;
				m_ConnectionPoint.Advise(eventSinkHelper, out dwCookie);
				// The cookie stays on the sink so that remove or Dispose can unadvise exactly this
				// registration.
				eventSinkHelper.m_dwCookie = dwCookie;
				eventSinkHelper.m_OnInteractiveChangeDelegate = eventHandler;
				m_aEventSinkHelpers.Add(eventSinkHelper);
			}
		}
		public void remove_OnInteractiveChange(_IApplicationEvents_OnInteractiveChangeEventHandler eventHandler)
		{
			lock (this)
			{
				// A null list means nothing is connected, so the remove does nothing.
				if (m_aEventSinkHelpers == null) return;
				int iCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < iCount; i++)
				{
					_IApplicationEvents_SinkHelper eventSinkHelper = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[i];
					// Sinks added for the other event have a null delegate here and are skipped;
					// only the first matching sink is removed, so a handler added twice needs two
					// removes.
					if (eventSinkHelper.m_OnInteractiveChangeDelegate != null && eventSinkHelper.m_OnInteractiveChangeDelegate.Equals(eventHandler))
					{
						// The list shifts after RemoveAt and iCount is now stale, which is why the
						// loop breaks once a match is handled.
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
						// iCount was read before RemoveAt, so 1 means the list is now empty; with
						// one OnVisibleChange sink and one OnInteractiveChange sink, iCount is 2
						// and the connection stays open.
						if (iCount == 1)
						{
							//if no sinks are attached release the connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}
		public void add_OnVisibleChange(_IApplicationEvents_OnVisibleChangeEventHandler eventHandler)
		{
			lock (this)
			{
				// Uses the same connection point and sink list as OnInteractiveChange; each sink
				// holds only the delegate of the event it was added for.
				if (m_ConnectionPoint == null) Init();
				_IApplicationEvents_SinkHelper eventSinkHelper = new _IApplicationEvents_SinkHelper();
				int dwCookie = 0;
				m_ConnectionPoint.Advise(eventSinkHelper, out dwCookie);
				eventSinkHelper.m_dwCookie = dwCookie;
				eventSinkHelper.m_OnVisibleChangeDelegate = eventHandler;
				m_aEventSinkHelpers.Add(eventSinkHelper);
			}
		}
		public void remove_OnVisibleChange(_IApplicationEvents_OnVisibleChangeEventHandler eventHandler)
		{
			lock (this)
			{
				if (m_aEventSinkHelpers == null) return;
				int iCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < iCount; i++)
				{
					_IApplicationEvents_SinkHelper eventSinkHelper = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[i];
					if (eventSinkHelper.m_OnVisibleChangeDelegate != null && eventSinkHelper.m_OnVisibleChangeDelegate.Equals(eventHandler))
					{
						m_aEventSinkHelpers.RemoveAt(i);
						m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
						if (iCount == 1)
						{
							//if no sinks are attached release the connection point
							Marshal.ReleaseComObject(m_ConnectionPoint);
							m_ConnectionPoint = null;
							m_aEventSinkHelpers = null;
						}
						break;
					}
				}
			}
		}

		public _IApplicationEvents_EventProvider(Object RCWConnectionContainer)
		{
			m_ConnectionPointContainer = (IConnectionPointContainer)RCWConnectionContainer;
		}

		private void ReleaseConnectionPoint()
		{
			lock (this)
			{
				if (m_ConnectionPoint == null) return;
				// Sinks for both events share this list, so Dispose unadvises all of them
				// together.
				int iCount = m_aEventSinkHelpers.Count;
				for (int i = 0; i < iCount; i++)
				{
					_IApplicationEvents_SinkHelper eventSinkHelper = (_IApplicationEvents_SinkHelper)m_aEventSinkHelpers[i];
					m_ConnectionPoint.Unadvise(eventSinkHelper.m_dwCookie);
				}
				Marshal.ReleaseComObject(m_ConnectionPoint);
				m_ConnectionPoint = null;
				m_aEventSinkHelpers = null;
			}
		}

		public void Dispose()
		{
			this.ReleaseConnectionPoint();
			GC.SuppressFinalize(this);
		}
	}
}
