/*
 * Turns .NET event subscriptions for the instrument-control notify events into COM
 * connection-point connections on the object given to the constructor. The first add_ call runs
 * Init, which finds the connection point and creates the sink list. Each add_ call then wraps its
 * one handler in a new _IDAQInstrumentControlNotify_SinkHelper, advises it and keeps its cookie.
 * Each remove_ call unadvises the first sink holding that handler; once no sinks remain, it
 * releases the connection point so a later add_ starts again with Init. Dispose unadvises the
 * remaining sinks. Every member that touches the shared fields locks the instance.
 */
namespace Interop.DataAcqServer
{   
	using System;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices;
	using System.Collections;
	using System.Runtime.InteropServices.ComTypes;

    // Helper class containing Add and Remove event methods for DAQInstrumentControlNotify
	
	internal sealed partial class _IDAQInstrumentControlNotify_EventProvider
        :  _IDAQInstrumentControlNotify_Event
        , IDisposable
        {
        /// <summary>
        /// The source object as cast in the constructor. It is kept for the provider's whole
        /// lifetime so Init can look the connection point up again after it has been released.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one _IDAQInstrumentControlNotify_SinkHelper per successful add_ call, in the order
        /// they were added, across all event kinds. It is null before the first add_ and again
        /// after the last sink is removed or Dispose runs.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// The connection point found by Init. A null value signals that Init has to run on the
        /// next add_; the remove_ methods and Dispose set it back to null after releasing it.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
    
        /// <summary>
        /// Lazily prepares the shared state. It is called only from the add_ methods, under their
        /// lock, and only when m_ConnectionPoint is null, so the sink list is recreated whenever
        /// the connection point is.
        /// </summary>
        private void Init()
        {
            // Locate the connection point.
            IConnectionPoint pCP;
            // Identifies the outgoing interface to look up, built from a fixed 16-byte array in
            // the byte order the Guid(byte[]) constructor expects.
            Guid g = new Guid(new byte[] { 0xb3, 0xa4, 0x5d, 0x1e, 0x98, 0xb3, 0xd6, 0x11,
                                    0x8a, 0xe7, 0x00, 0x50, 0xda, 0x2e, 0xbf, 0x46});
            // If the container does not support the interface, the interop call throws before
            // either field is set. m_ConnectionPoint then stays null and the next add_ retries the
            // lookup.
            m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            m_ConnectionPoint = pCP;
    
            // Create the list.
            m_aEventSinkHelpers = new ArrayList();
        }
        
        /// <summary>
        /// Event accessor for DownloadScriptProgress. It subscribes one handler by giving it its
        /// own sink and its own COM connection, so adding the same handler twice makes two
        /// connections, each with its own cookie.
        /// </summary>
        public void add_DownloadScriptProgress(_IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler 
            handler)
        {
            // Locking the instance makes the null check, Init, Advise and the list update one step
            // with respect to concurrent add_, remove_ and Dispose calls on this provider.
            lock (this)
            {
                // True on the very first add_, and again after the last remove_ or Dispose has
                // released the connection point.
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                // Only this one delegate field is set on the sink, which is what lets
                // remove_DownloadScriptProgress pick the sink out by comparing that field alone.
                sinkHelper.m_DownloadScriptProgressDelegate = handler;
                int nConnectionCookie;
                // Advise connects the sink and returns the cookie that Unadvise needs later. If it
                // throws, the sink is never stored, though a connection point obtained by Init in
                // this call stays held.
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                // Kept on the sink itself so remove_ and Dispose can unadvise this exact
                // connection.
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Event accessor that unsubscribes one DownloadScriptProgress handler. A handler that was
        /// never added, or a null handler, leaves everything unchanged. A handler added twice needs
        /// two calls, since only the first matching sink is removed per call.
        /// </summary>
        public void remove_DownloadScriptProgress(_IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                // nCount counts sinks for every event kind, not just this one, so the release
                // below waits until the whole list is about to become empty.
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    // Delegate.Equals matches on the same target object and method, so a new
                    // delegate built from the same method matches the one that was added. Sinks
                    // made for other events have this field null and are skipped.
                    if (sinkHelper.m_DownloadScriptProgressDelegate != null && 
                        sinkHelper.m_DownloadScriptProgressDelegate.Equals(handler))
                    {
                        // Index i is still valid here because the loop stops right after this
                        // removal.
                        m_aEventSinkHelpers.RemoveAt(i);
                        // Uses the cookie stored by add_DownloadScriptProgress to end exactly this
                        // sink's connection.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        // nCount was read before RemoveAt, so a value of 1 means this was the only
                        // sink. Example: sinks for StatusChanged and this event give nCount 2, so
                        // removing this one keeps the connection point. Removing the StatusChanged
                        // sink afterwards sees nCount 1 and releases it.
                        if (nCount <= 1)
                        {
                            // Decrements the reference count held by the runtime callable wrapper
                            // for the connection point. The container reference in
                            // m_ConnectionPointContainer is kept so Init can look the point up
                            // again.
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            // Nulling the list makes later remove_ calls return at once until an
                            // add_ runs Init, which creates a new list.
                            m_aEventSinkHelpers = null;
                        }
                        // Required after a match: the list has shrunk but the loop bound nCount
                        // has not, so continuing could index past the end, and the list may
                        // already be null.
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a StatusChanged handler with the same steps as add_DownloadScriptProgress,
        /// storing it in m_StatusChangedDelegate. Each call adds one more entry to the shared sink
        /// list.
        /// </summary>
        public void add_StatusChanged(_IDAQInstrumentControlNotify_StatusChangedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_StatusChangedDelegate = handler;
                int nConnectionCookie;
                // Each Advise adds a separate connection on the same connection point. The shared
                // m_ConnectionPoint is never replaced while it is non-null, because Init runs only
                // when it is null.
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a StatusChanged handler, matching only against m_StatusChangedDelegate. A
        /// delegate that was added under a different event is never removed here, even if it wraps
        /// the same method.
        /// </summary>
        public void remove_StatusChanged(_IDAQInstrumentControlNotify_StatusChangedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_StatusChangedDelegate != null && 
                        sinkHelper.m_StatusChangedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        // Example: with a single sink left, nCount is 1, the match removes it, and
                        // both shared fields go back to null, as before the first add_.
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes an OnError handler in m_OnErrorDelegate. If Init runs here, it is because no
        /// sink of any kind is currently registered.
        /// </summary>
        public void add_OnError(_IDAQInstrumentControlNotify_OnErrorEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_OnErrorDelegate = handler;
                int nConnectionCookie;
                // When this is the first add_ after a release, Advise is called on the connection
                // point that Init has just looked up again.
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes an OnError handler. It returns early when the list is null, which covers a
        /// provider that never had a handler, has lost its last one, or has been disposed.
        /// </summary>
        public void remove_OnError(_IDAQInstrumentControlNotify_OnErrorEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                // For example, with three sinks and a match at index 0, nCount is 3. The sink is
                // removed and unadvised, and the two remaining connections stay live.
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_OnErrorDelegate != null && 
                        sinkHelper.m_OnErrorDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes an InstrumentWentOffline handler. The sink holds only
        /// m_InstrumentWentOfflineDelegate and its cookie.
        /// </summary>
        public void add_InstrumentWentOffline(_IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_InstrumentWentOfflineDelegate = handler;
                int nConnectionCookie;
                // The sink is stored only after Advise has returned a cookie, so every entry in
                // the list has a cookie that Unadvise can use.
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes an InstrumentWentOffline handler. The search walks the list from index 0,
        /// so when the same handler was added twice, the older sink is removed first.
        /// </summary>
        public void remove_InstrumentWentOffline(_IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_InstrumentWentOfflineDelegate != null && 
                        sinkHelper.m_InstrumentWentOfflineDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        // The list is created only in Init, right after m_ConnectionPoint is
                        // assigned, and both are cleared together. A non-null list here therefore
                        // comes with the connection point that advised its sinks.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes an InstrumentWentOnline handler. The connection point is looked up again only
        /// if no handler of any event is registered at this moment.
        /// </summary>
        public void add_InstrumentWentOnline(_IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_InstrumentWentOnlineDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes an InstrumentWentOnline handler. If no sink's
        /// m_InstrumentWentOnlineDelegate equals it, the loop finishes without a change and nothing
        /// is released.
        /// </summary>
        public void remove_InstrumentWentOnline(_IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_InstrumentWentOnlineDelegate != null && 
                        sinkHelper.m_InstrumentWentOnlineDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a ReplyReceived handler. Since each handler gets its own connection, the
        /// number of sinks and of live connections grows by one per call.
        /// </summary>
        public void add_ReplyReceived(_IDAQInstrumentControlNotify_ReplyReceivedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_ReplyReceivedDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a ReplyReceived handler. It touches at most one sink per call because of
        /// the break after the first match.
        /// </summary>
        public void remove_ReplyReceived(_IDAQInstrumentControlNotify_ReplyReceivedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_ReplyReceivedDelegate != null && 
                        sinkHelper.m_ReplyReceivedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a ReplyTimeout handler in m_ReplyTimeoutDelegate, using the same lazy Init as
        /// every other add_ accessor.
        /// </summary>
        public void add_ReplyTimeout(_IDAQInstrumentControlNotify_ReplyTimeoutEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_ReplyTimeoutDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a ReplyTimeout handler. The release check uses the total sink count, so
        /// ReplyTimeout sinks can be removed while sinks of other events keep the connection point
        /// alive.
        /// </summary>
        public void remove_ReplyTimeout(_IDAQInstrumentControlNotify_ReplyTimeoutEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_ReplyTimeoutDelegate != null && 
                        sinkHelper.m_ReplyTimeoutDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        // The cookie comes from the add_ call that created this sink; sinks of
                        // other kinds keep their own cookies untouched.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes an InstrumentErrorOccurred handler. The lock is taken on this instance, so
        /// any other code that locks the provider object also waits here.
        /// </summary>
        public void add_InstrumentErrorOccurred(_IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_InstrumentErrorOccurredDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes an InstrumentErrorOccurred handler. Example: after
        /// add_InstrumentErrorOccurred(h) and then this call with h, with nothing else registered,
        /// nCount is 1. The connection point is released and the next add_ runs Init.
        /// </summary>
        public void remove_InstrumentErrorOccurred(_IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_InstrumentErrorOccurredDelegate != null && 
                        sinkHelper.m_InstrumentErrorOccurredDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a NewPacketReceived handler. The delegate is stored before Advise, so the
        /// sink already holds it when the connection is made.
        /// </summary>
        public void add_NewPacketReceived(_IDAQInstrumentControlNotify_NewPacketReceivedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_NewPacketReceivedDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a NewPacketReceived handler. The cast below is to
        /// _IDAQInstrumentControlNotify_SinkHelper because the add_ methods put only those objects
        /// in the list.
        /// </summary>
        public void remove_NewPacketReceived(_IDAQInstrumentControlNotify_NewPacketReceivedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_NewPacketReceivedDelegate != null && 
                        sinkHelper.m_NewPacketReceivedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a DownloadFirmwareProgress handler. nConnectionCookie is an out argument,
        /// filled by Advise and copied to the sink before the sink is listed.
        /// </summary>
        public void add_DownloadFirmwareProgress(_IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_DownloadFirmwareProgressDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a DownloadFirmwareProgress handler. Sinks whose
        /// m_DownloadFirmwareProgressDelegate is null, which are the sinks added for other events,
        /// are skipped by the null test before Equals is called.
        /// </summary>
        public void remove_DownloadFirmwareProgress(_IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_DownloadFirmwareProgressDelegate != null && 
                        sinkHelper.m_DownloadFirmwareProgressDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a UserInteractionRequired handler through its own sink and cookie, like the
        /// other add_ accessors.
        /// </summary>
        public void add_UserInteractionRequired(_IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_UserInteractionRequiredDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a UserInteractionRequired handler. Calling it after Dispose returns at
        /// once, because Dispose leaves the list null.
        /// </summary>
        public void remove_UserInteractionRequired(_IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_UserInteractionRequiredDelegate != null && 
                        sinkHelper.m_UserInteractionRequiredDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a RunStateChanged handler in m_RunStateChangedDelegate, adding one sink and
        /// one connection.
        /// </summary>
        public void add_RunStateChanged(_IDAQInstrumentControlNotify_RunStateChangedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_RunStateChangedDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a RunStateChanged handler. When it removes the last sink, it also releases
        /// the connection point, the same way the other remove_ accessors do.
        /// </summary>
        public void remove_RunStateChanged(_IDAQInstrumentControlNotify_RunStateChangedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_RunStateChangedDelegate != null && 
                        sinkHelper.m_RunStateChangedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes an AcquireStateChanged handler in m_AcquireStateChangedDelegate, obtaining
        /// one more Advise cookie.
        /// </summary>
        public void add_AcquireStateChanged(_IDAQInstrumentControlNotify_AcquireStateChangedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_AcquireStateChangedDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes an AcquireStateChanged handler. Example: the list holds a RunStateChanged
        /// sink and an AcquireStateChanged sink, so nCount is 2 and the match is at i = 1. That
        /// sink is removed and unadvised, one entry remains, and the connection point stays held.
        /// </summary>
        public void remove_AcquireStateChanged(_IDAQInstrumentControlNotify_AcquireStateChangedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_AcquireStateChangedDelegate != null && 
                        sinkHelper.m_AcquireStateChangedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a QueryClientPID handler in m_QueryClientPIDDelegate. As with every add_, an
        /// exception from Init or Advise reaches the caller and no sink is stored.
        /// </summary>
        public void add_QueryClientPID(_IDAQInstrumentControlNotify_QueryClientPIDEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_QueryClientPIDDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a QueryClientPID handler by removing the first sink whose
        /// m_QueryClientPIDDelegate equals it.
        /// </summary>
        public void remove_QueryClientPID(_IDAQInstrumentControlNotify_QueryClientPIDEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_QueryClientPIDDelegate != null && 
                        sinkHelper.m_QueryClientPIDDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Subscribes a ClamShellChanged handler in m_ClamShellChangedDelegate.
        /// </summary>
        public void add_ClamShellChanged(_IDAQInstrumentControlNotify_ClamShellChangedEventHandler 
            handler)
        {
            lock (this)
            {
                if (m_ConnectionPoint == null)
                    Init();
    
                // Create a new sink.
                _IDAQInstrumentControlNotify_SinkHelper sinkHelper = new _IDAQInstrumentControlNotify_SinkHelper();
                sinkHelper.m_ClamShellChangedDelegate = handler;
                int nConnectionCookie;
                m_ConnectionPoint.Advise(sinkHelper, out nConnectionCookie);
                sinkHelper.m_dwCookie = nConnectionCookie;
                // Store the new sink.
                m_aEventSinkHelpers.Add(sinkHelper);
                return;
            }
        }
                
        /// <summary>
        /// Unsubscribes a ClamShellChanged handler. Removing the final sink of any kind here
        /// returns the provider to its state right after construction.
        /// </summary>
        public void remove_ClamShellChanged(_IDAQInstrumentControlNotify_ClamShellChangedEventHandler 
            handler)
        {
            lock (this)
            {
                // Search the connection point for the event interface.
                if (m_aEventSinkHelpers == null)
                    return;
                int nCount = m_aEventSinkHelpers.Count;
                for(int i = 0; i < nCount; i++)
                {
                    _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                        (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                    if (sinkHelper.m_ClamShellChangedDelegate != null && 
                        sinkHelper.m_ClamShellChangedDelegate.Equals(handler))
                    {
                        m_aEventSinkHelpers.RemoveAt(i);
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                        if (nCount <= 1)
                        {
                            System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                            m_ConnectionPoint = null;
                            m_aEventSinkHelpers = null;
                        }
                        break;
                    }
                }
                return;
            }
        }
                
        /// <summary>
        /// Only stores the source object; no COM call is made until the first add_ accessor runs
        /// Init.
        /// </summary>
        public _IDAQInstrumentControlNotify_EventProvider(object obj)
        {
            // The cast throws InvalidCastException when a non-null object does not expose
            // IConnectionPointContainer, so an unsuitable source is rejected here rather than at
            // the first add_.
            m_ConnectionPointContainer = (IConnectionPointContainer)obj;
        }
        
        /// <summary>
        /// Cleanup unadvises every sink and releases the connection point, after which finalization
        /// is suppressed so it does not run a second time.
        /// </summary>
        public void Dispose()
        {
            // Takes the same lock as the accessors, so Dispose cannot interleave with an add_ or
            // remove_ in progress.
            lock (this)
            {
                // Skips all COM work when no connection point is held, so a second Dispose, or one
                // before any add_, only suppresses finalization.
                if (m_ConnectionPoint != null)
                {
                    // Unlike the remove_ loops, this loop removes nothing from the list while
                    // iterating, so the count read here stays valid for the whole loop.
                    int nCount = m_aEventSinkHelpers.Count;
                    for(int i = 0; i < nCount; i++)
                    {
                        _IDAQInstrumentControlNotify_SinkHelper sinkHelper = 
                            (_IDAQInstrumentControlNotify_SinkHelper)m_aEventSinkHelpers[i];
                        // Every stored sink is unadvised with its own cookie, whichever event it
                        // was created for.
                        m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                    }
                    // Released only after every sink is unadvised, since Unadvise is called
                    // through this connection point.
                    System.Runtime.InteropServices.Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    // Nulling both fields lets a later add_ reconnect through Init, just as after
                    // the last remove_.
                    m_aEventSinkHelpers = null;
                }
            }
            // Runs outside the lock, whether or not there was anything to release.
            System.GC.SuppressFinalize(this);    
        }
    }
}
