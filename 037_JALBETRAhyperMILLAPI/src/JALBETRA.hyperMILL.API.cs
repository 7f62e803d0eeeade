/*
 * Bridges COM connection-point events to .NET delegates. The provider keeps a weak reference to
 * the event source and finds its connection point on the first subscription. Each added handler
 * gets its own sink helper, which is advised on that connection point and keeps the returned
 * cookie; the sink then forwards every incoming OnEvent call to its delegate. Removing the last
 * handler unadvises the sink, releases the connection point and clears the state, so a later add
 * initializes again. Add and remove lock on the provider instance, and Dispose unadvises every
 * sink that is still registered.
 */
namespace JALBETRA.hyperMILL.API
{
    using System;
    using System.Runtime.InteropServices;

    // Adds an OnXXX method for each event method defined in the interface and
    // handles the call standard _IHMEventManagerEvents to OnXXX transition.
    [TypeLibType(TypeLibTypeFlags.FHidden)]
    [ClassInterface(ClassInterfaceType.None)]
    public sealed class _IHMEventManagerEvents_SinkHelper : _IHMEventManagerEvents
    {
        /// <summary>
        /// Handler this sink forwards to; the provider assigns it only after Advise has returned.
        /// </summary>
        public _IHMEventManagerEvents_OnEventEventHandler m_OnEventDelegate; 

        /// <summary>
        /// Cookie returned by Advise, needed to Unadvise exactly this sink later.
        /// </summary>
        public int m_dwCookie;

        public void OnEvent(string a, ref object b)
        {
            // Events arriving before the delegate is assigned are dropped instead of throwing.
            if (m_OnEventDelegate != null)
            {
                m_OnEventDelegate(a, ref b);
            }
        }

        internal _IHMEventManagerEvents_SinkHelper()
        {
            m_dwCookie = 0;
            m_OnEventDelegate = null;
        }
    }

    internal sealed partial class _IHMEventManagerEvents_EventProvider : _IHMEventManagerEvents_Event, IDisposable
    {
        /// <summary>
        /// Held weakly so the provider does not keep the event source alive; Init reads Target only
        /// at the first subscription.
        /// </summary>
        private System.WeakReference m_wkConnectionPointContainer;
        private System.Collections.ArrayList m_aEventSinkHelpers;
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        private void Init()
        {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            System.Runtime.InteropServices.ComTypes.IConnectionPointContainer pCPC = (System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)m_wkConnectionPointContainer.Target;
            // Interface id that FindConnectionPoint looks up on the container.
            System.Guid g = new System.Guid(new byte[] { 0x82, 0xfd, 0xfb, 0xde, 0xc5, 0xc8, 0x95, 0x45, 0xae, 0x97, 0x72, 0x24, 0x13, 0xcb, 0xb8, 0x5 });

            pCPC.FindConnectionPoint(ref g, out pCP);
            m_ConnectionPoint = (System.Runtime.InteropServices.ComTypes.IConnectionPoint)pCP;

            // A fresh sink list for each connection; it is reset to null when the last sink is
            // removed.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }

        #region IHMEventManagerEvents_Event Members

        public event _IHMEventManagerEvents_OnEventEventHandler OnEvent
        {
            add
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    // Runs on the first add after construction, or after the last remove has
                    // released everything.
                    if (m_ConnectionPoint == null)
                        Init();
                    _IHMEventManagerEvents_SinkHelper eventSink = new _IHMEventManagerEvents_SinkHelper();
                    int cookie = 0;
                    // Advise comes before the delegate is set, and the cookie is stored so remove
                    // can find and unadvise this sink.
                    m_ConnectionPoint.Advise(eventSink, out cookie);
                    eventSink.m_dwCookie = cookie;
                    eventSink.m_OnEventDelegate = value;
                    m_aEventSinkHelpers.Add(eventSink);
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
            remove
            {
                System.Threading.Monitor.Enter(this);
                try
                {
                    if (m_aEventSinkHelpers != null)
                    {
                        int helperCount = m_aEventSinkHelpers.Count;
                        for (int i = 0; i < helperCount; i++)
                        {
                            _IHMEventManagerEvents_SinkHelper eventSink = (_IHMEventManagerEvents_SinkHelper)m_aEventSinkHelpers[i];
                            // Delegate Equals compares target and method, so a handler added twice
                            // is removed one sink per call.
                            if ((eventSink.m_OnEventDelegate != null) && (eventSink.m_OnEventDelegate.Equals(value)))
                            {
                                m_aEventSinkHelpers.RemoveAt(i);
                                m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
                                // helperCount was read before RemoveAt, so 1 means the list is now
                                // empty; for example, after two adds the second remove releases
                                // the connection point.
                                if (helperCount == 1)
                                {
                                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                                    m_ConnectionPoint = null;
                                    m_aEventSinkHelpers = null;
                                }
                                // Stopping right after RemoveAt keeps the loop from reading
                                // shifted indices.
                                break;
                            }
                        }
                    }
                }
                finally
                {
                    System.Threading.Monitor.Exit(this);
                }
            }
        }

        #endregion

        #region IDisposable Members

        public _IHMEventManagerEvents_EventProvider(object pContainer)
        {
            // The cast throws if pContainer does not implement IConnectionPointContainer.
            m_wkConnectionPointContainer = new System.WeakReference((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)pContainer);
        }

        /// <summary>
        /// Detaches every sink still advised and releases the connection point.
        /// </summary>
#pragma warning disable CS0465
        public void Finalize()
#pragma warning restore CS0465
        {
            // Nothing is advised or cleanup already ran, so repeated calls return here.
            if (m_ConnectionPoint == null)
                return;
            foreach (_IHMEventManagerEvents_SinkHelper eventSink in m_aEventSinkHelpers)
                m_ConnectionPoint.Unadvise(eventSink.m_dwCookie);
            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
            m_ConnectionPoint = null;
            m_aEventSinkHelpers = null;
        }

        public void Dispose()
        {
            Finalize();
            // Cleanup is already done, so finalization of this object is skipped.
            System.GC.SuppressFinalize(this);
        }

        #endregion
    }
}
