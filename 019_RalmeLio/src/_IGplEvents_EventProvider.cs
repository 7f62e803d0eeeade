/*
 * Connects .NET delegates to a COM object's outgoing ReadyStateChange events through the COM
 * connection point protocol. The constructor only stores the container. The connection point and
 * the list of sink helpers are created on the first add and are released and cleared when the last
 * handler is removed. Each added delegate gets its own sink helper, advised on the connection
 * point, and the helper keeps the returned cookie so remove can unadvise it. Add and remove both
 * lock on the provider instance, so they never run at the same time.
 */
namespace RalmeLio
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Threading;

    /// <summary>
    /// Event provider for the COM component's _IGplEvents connection point
    /// </summary>
    internal sealed partial class _IGplEvents_EventProvider : _IGplEvents_Event, IDisposable
    {
        // Private Members

        /// <summary>
        /// Container Object
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;

        /// <summary>
        /// Registered event sink helpers
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        /// <summary>
        /// Connection point of the event interface
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;


        // Construction

        /// <summary>
        /// Constructor, only initializes the IConnectionPointContainer
        /// </summary>
        public _IGplEvents_EventProvider(Object pUnk)
        {
            // The cast throws InvalidCastException if pUnk does not implement
            // IConnectionPointContainer, so a wrong object fails here rather than at the first
            // subscription.
            m_ConnectionPointContainer = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pUnk;
        }

        /// <summary>
        /// Releases the connection point and suppresses finalization
        /// </summary>
        public void Dispose()
        {
            // Runs the finalizer logic on demand; suppressing finalization afterwards keeps it
            // from running again when the object is collected.
            Finalize();
            GC.SuppressFinalize(this);
        }


        /// <summary>
        /// Initializes the Connection Point
        /// </summary>
        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint icp = null;
            // Identifies the event interface whose connection point is requested, given as the
            // GUID's raw 16 bytes.
            var riid = new Guid(new Byte[] { 214, 22, 198, 140, 124, 19, 211, 17, 129, 108, 0, 96, 176, 238, 104, 243 });
            // If this throws, m_ConnectionPoint stays null and the helper list is not created, so
            // the next add retries Init.
            m_ConnectionPointContainer.FindConnectionPoint(ref riid, out icp);
            m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)icp;
            m_aEventSinkHelpers = new ArrayList();

        }


        /// <summary>
        /// Adds an event handler for the 'ReadyStateChange' event
        /// </summary>
        public void add_ReadyStateChange(_IGplEvents_ReadyStateChangeEventHandler
            EventSink)
        {
            // Lock implemented via the SyncLock construct

            bool fLockTaken = false;
            try
            {
                Monitor.Enter(this, ref fLockTaken);

                // Null here means no handler has been added yet, or the last one was removed, so
                // the connection point must be looked up again.
                if (m_ConnectionPoint == null)
                {
                    Init();
                }

                var EventSinkHelper = new _IGplEvents_SinkHelper();

                var iCookie = 0;

                // Advise must succeed before the helper is stored; if it throws, the list is left
                // unchanged.
                m_ConnectionPoint.Advise(EventSinkHelper, out iCookie);

                EventSinkHelper.m_dwCookie = iCookie;
                EventSinkHelper.m_ReadyStateChangeDelegate = EventSink;
                m_aEventSinkHelpers.Add(EventSinkHelper);
            }
            finally
            {
                // Exit is called only if Enter actually took the lock, so an exception inside
                // Enter does not release a lock that is not held.
                if (fLockTaken)
                {
                    Monitor.Exit(this);
                }
            }
        }


        /// <summary>
        /// Removes an existing Event Handler
        /// </summary>
        public void remove_ReadyStateChange(_IGplEvents_ReadyStateChangeEventHandler EventSink)
        {
            // Lock implemented via the SyncLock construct

            bool fLockTaken = false;
            try
            {
                Monitor.Enter(this, ref fLockTaken);
                // A null list means there are no subscriptions, so removing does nothing.
                if (m_aEventSinkHelpers == null)
                {
                    return;
                }
                var Cnt = m_aEventSinkHelpers.Count;

                for (var i = 0; i < Cnt; i++)
                {
                    var EventSinkHelper = (_IGplEvents_SinkHelper)(m_aEventSinkHelpers[i]);
                    // Only the first matching helper is removed, so a delegate that was added
                    // twice needs two removes.
                    if ((EventSinkHelper.m_ReadyStateChangeDelegate != null) && EventSinkHelper.m_ReadyStateChangeDelegate.Equals(EventSink))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(EventSinkHelper.m_dwCookie);
                        // Cnt is the count from before RemoveAt, so 1 means the list is now empty.
                        // The connection point is then released and the state is reset, so a later
                        // add calls Init again.
                        if (Cnt == 1)
                        {
                            Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
            }
            finally
            {
                if (fLockTaken)
                {
                    Monitor.Exit(this);
                }
            }
        }
    }
}
