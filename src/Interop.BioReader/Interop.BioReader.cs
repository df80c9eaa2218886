/*
 * Connects a COM event source to .NET delegates, one event at a time, through a connection point.
 * The constructor only stores the container. The first add_ call runs Init, which looks up the
 * connection point by a fixed interface id and creates the sink list. Each add_ method advises a
 * new sink helper that carries one delegate and the cookie Advise returned. Each remove_ method
 * unadvises the first helper whose delegate for that event equals the one passed, and releases the
 * connection point when the last helper goes; Dispose unadvises whatever remains.
 */
using System;
using System.Runtime.InteropServices;
using System.Runtime.InteropServices.ComTypes;
using System.Collections;
namespace Interop.BioReader
{
    internal sealed partial class _IDAQBioReaderEvents_EventProvider : _IDAQBioReaderEvents_Event, System.IDisposable
    {
        /// <summary>
        /// Set by the constructor and read only by Init. Every later lookup of the connection point
        /// goes through it, so it must stay usable for as long as handlers may still be added.
        /// </summary>
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Holds one sink helper per successful add_ call, in call order. Init creates it, and it
        /// is set back to null whenever the connection point is released, so null here means no
        /// subscriptions are tracked.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;
        /// <summary>
        /// Null until the first add_, and null again after the last handler is removed or Dispose
        /// runs. Init assigns it and every release path nulls it, so it goes null together with
        /// m_aEventSinkHelpers. The add_ methods test it to decide whether Init must run first.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        /// <summary>
        /// Called only from inside the add_ methods' locked regions. If FindConnectionPoint throws,
        /// m_ConnectionPoint is never assigned, so the next add_ call tries the lookup again.
        /// </summary>
        private void Init()
        {
            IConnectionPoint pConnectionPoint = null;
            // This id names the outgoing interface whose connection point is requested. It is a
            // local variable because FindConnectionPoint takes it by ref.
            System.Guid eventsInterfaceId = new System.Guid(new byte[] { 96, 128, 5, 66, 23, 204, 214, 17, 138, 239, 0, 1, 2, 54, 216, 7 });
            m_ConnectionPointContainer.FindConnectionPoint(ref eventsInterfaceId, out pConnectionPoint);
            m_ConnectionPoint = pConnectionPoint;
            // A new list is made on every Init, so after a full release no old helpers carry over
            // into the new subscription set.
            m_aEventSinkHelpers = new ArrayList();
        }
        #region _IDAQBioReaderEvents_Event Members
        /// <summary>
        /// Subscribes value by advising a new sink helper on the connection point. Each call makes
        /// its own helper and its own Advise, so adding the same delegate twice creates two
        /// helpers, and each one needs its own remove_DownloadScriptProgress call.
        /// </summary>
        public void add_DownloadScriptProgress(_IDAQBioReaderEvents_DownloadScriptProgressEventHandler value)
        {
            // Monitor.Enter(this) takes the same monitor as the lock(this) in Dispose. An add
            // therefore cannot interleave with a removal, with another add, or with disposal.
            System.Threading.Monitor.Enter(this);
            try
            {
                // Lazy setup. The connection point is looked up only when the first handler
                // arrives, or again after the last one was removed and the point was released.
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                // Every subscription gets its own helper instead of sharing one, because the
                // cookie used to unadvise belongs to a single Advise call.
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // Advise runs before the helper is stored. If it throws, nothing is added to the
                // list, and the finally block still releases the monitor.
                m_ConnectionPoint.Advise(oSink, out cookie);
                // The cookie identifies this one subscription at the connection point, and it is
                // the only value Unadvise needs later.
                oSink.m_dwCookie = cookie;
                // Only this delegate field is set on the helper. The remove_ methods rely on that:
                // a helper whose field for their event is null belongs to some other event.
                oSink.m_DownloadScriptProgressDelegate = value;
                // The list grows by one per successful add. Removal scans from index 0, so of
                // several equal registrations the oldest is removed first.
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Unsubscribes with a linear scan for the first helper whose DownloadScriptProgress
        /// delegate equals value. A value that was never added, or a call made after the list was
        /// released, changes nothing and raises no error.
        /// </summary>
        public void remove_DownloadScriptProgress(_IDAQBioReaderEvents_DownloadScriptProgressEventHandler value)
        {
            // The monitor is taken before the try block. The finally block releases it whether the
            // scan finds a match, finds none, or Unadvise throws.
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                // Null once the last handler was removed or Dispose ran. The method then has
                // nothing to unadvise and returns.
                if (null != m_aEventSinkHelpers)
                {
                    // iMax keeps the count from before the removal, so the release test below
                    // compares against the old size, not the new one.
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Delegate.Equals compares invocation lists, so a separately created
                        // delegate for the same method and target matches one added earlier.
                        // Helpers created for other events have null in this field and are
                        // skipped.
                        if ((null != sinkHelper.m_DownloadScriptProgressDelegate) && (sinkHelper.m_DownloadScriptProgressDelegate.Equals(value)))
                        {
                            // Only the first match is removed. The break below ends the scan, so a
                            // delegate added twice needs two remove_ calls.
                            m_aEventSinkHelpers.RemoveAt(index);
                            // Ends only this helper's subscription. Other helpers advised on the
                            // same connection point stay subscribed.
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: with two helpers, iMax is 2 and the connection point is
                            // kept. Removing the last one later gives iMax 1, so the point is
                            // released and both fields become null.
                            if (iMax <= 1)
                            {
                                // Drops the runtime's reference to the connection point obtained
                                // through FindConnectionPoint. The container stored by the
                                // constructor is not released.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                // Nulling this field makes the next add_ call run Init again,
                                // which fetches a new connection point from the container.
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            // Leaving at once also keeps the loop from indexing past the list,
                            // whose count has just dropped below iMax.
                            break;
                        }
                    }
                }
            }
            finally
            {
                // The monitor is released on every path, including exceptions from Unadvise or
                // ReleaseComObject.
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Registers a StatusChanged handler using the same steps as every add_ method: lazy Init
        /// under the lock, one new helper, one Advise, then the cookie and delegate are stored and
        /// the helper is appended.
        /// </summary>
        public void add_StatusChanged(_IDAQBioReaderEvents_StatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // This check and Init both run inside the locked region. Two threads adding their
                // first handlers at the same time therefore cannot both run Init.
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                // A null value is advised and stored as well. remove_StatusChanged skips helpers
                // whose field is null, so only Dispose unadvises such a helper.
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                // The field that is set is what ties this helper to StatusChanged.
                // remove_StatusChanged matches on this field alone.
                oSink.m_StatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Same scan as the other remove_ methods, keyed on m_StatusChangedDelegate. A helper
        /// registered for a different event is never removed here, even if it wraps an equal
        /// delegate.
        /// </summary>
        public void remove_StatusChanged(_IDAQBioReaderEvents_StatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                // Also covers a call made before any add_, since Init has not yet created the
                // list.
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        // The cast holds because only sink helpers are ever added to the list.
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_StatusChangedDelegate) && (sinkHelper.m_StatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            // Uses the cookie saved at add time. It must come from this helper,
                            // not from any other, or a different subscription would be ended.
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // iMax was read before RemoveAt, so a value of 1 means the list is now
                            // empty.
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                // Nulled together with the connection point, so the add_ methods'
                                // null test on m_ConnectionPoint alone is enough to rebuild both.
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers an OnError handler. Like every add_ method, it relies on Init having a
        /// container, which the constructor supplies.
        /// </summary>
        public void add_OnError(_IDAQBioReaderEvents_OnErrorEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // True on the first subscription and after any release by a remove_ method or by
                // Dispose.
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // m_ConnectionPoint is non-null here: it was either already set or just assigned
                // by Init, unless Init threw, in which case this line is never reached.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_OnErrorDelegate = value;
                // Appended only after Advise succeeded, so every entry in the list holds a live
                // cookie.
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one OnError registration, matching by delegate equality on the OnError field
        /// only.
        /// </summary>
        public void remove_OnError(_IDAQBioReaderEvents_OnErrorEventHandler value)
        {
            // iMax and index are declared outside the try block, but they are only assigned when
            // the list exists.
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // The null test comes first, so Equals is never called on a missing
                        // delegate. A null value passed in never matches, because Equals then
                        // returns false.
                        if ((null != sinkHelper.m_OnErrorDelegate) && (sinkHelper.m_OnErrorDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                // After this release m_ConnectionPoint is null. That null is the
                                // signal the add_ methods use to call Init again.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers an InstrumentWentOffline handler with its own helper and cookie, independent
        /// of handlers for any other event.
        /// </summary>
        public void add_InstrumentWentOffline(_IDAQBioReaderEvents_InstrumentWentOfflineEventHandler value)
        {
            // The same instance monitor guards all add_, remove_ and Dispose calls, so the list is
            // never changed by two threads at once.
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // The connection point keeps the cookie-to-sink association; this class keeps only
                // the cookie, inside the helper.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                // Stored after Advise returns. The helper is already registered at the connection
                // point at that moment.
                oSink.m_InstrumentWentOfflineDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one InstrumentWentOffline registration. The scan costs time in proportion to the
        /// total number of helpers for all events, not just this one.
        /// </summary>
        public void remove_InstrumentWentOffline(_IDAQBioReaderEvents_InstrumentWentOfflineEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    // Counts helpers for every event, because all of them share one list.
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Helpers from any add_ method other than add_InstrumentWentOffline leave
                        // this field null, so they fail this test.
                        if ((null != sinkHelper.m_InstrumentWentOfflineDelegate) && (sinkHelper.m_InstrumentWentOfflineDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // The release happens only when the removed helper was the last one of
                            // any event. Removing the last InstrumentWentOffline handler while
                            // other events still have handlers keeps the point.
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                // Once this is null, later remove_ calls return at the null test
                                // without scanning.
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers an InstrumentWentOnline handler. Its cookie is kept with the helper so this
        /// subscription alone can be ended later.
        /// </summary>
        public void add_InstrumentWentOnline(_IDAQBioReaderEvents_InstrumentWentOnlineEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                // Init also replaces the list, which is null whenever the connection point is
                // null.
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // Each Advise produces a new cookie, so repeated adds of one delegate stay
                // separately removable.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_InstrumentWentOnlineDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the first helper whose InstrumentWentOnline delegate equals value. Nothing
        /// happens if none matches.
        /// </summary>
        public void remove_InstrumentWentOnline(_IDAQBioReaderEvents_InstrumentWentOnlineEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Equality here is delegate equality, not reference identity, so
                        // unsubscribing with a newly built delegate of the same method and target
                        // works.
                        if ((null != sinkHelper.m_InstrumentWentOnlineDelegate) && (sinkHelper.m_InstrumentWentOnlineDelegate.Equals(value)))
                        {
                            // Removed from the list first; then its subscription is ended using
                            // the cookie it carried.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                // Example: one InstrumentWentOnline handler and one StatusChanged
                                // handler give iMax 2, so removing either one keeps the connection
                                // point.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a ReplyReceived handler following the shared add_ sequence.
        /// </summary>
        public void add_ReplyReceived(_IDAQBioReaderEvents_ReplyReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                // The helper type is shared by all events; the delegate field set below decides
                // which event it serves.
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                // The cookie is stored before the helper is added to the list, so every listed
                // helper can be unadvised.
                oSink.m_dwCookie = cookie;
                oSink.m_ReplyReceivedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one ReplyReceived registration by scanning the shared list from the front.
        /// </summary>
        public void remove_ReplyReceived(_IDAQBioReaderEvents_ReplyReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                // Null here after a full release or Dispose; the lock still gets released by the
                // finally block.
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_ReplyReceivedDelegate) && (sinkHelper.m_ReplyReceivedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            // The cookie ends only the matched subscription; any other
                            // ReplyReceived handlers stay active.
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                // Runs only when the list held exactly one helper before this
                                // removal.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a ReplyTimeout handler. Every call performs a separate Advise, even for a
        /// delegate that is already subscribed.
        /// </summary>
        public void add_ReplyTimeout(_IDAQBioReaderEvents_ReplyTimeoutEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // The returned cookie is the handle Dispose and remove_ReplyTimeout use to end
                // this subscription.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_ReplyTimeoutDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one ReplyTimeout registration; other ReplyTimeout handlers keep their own
        /// helpers.
        /// </summary>
        public void remove_ReplyTimeout(_IDAQBioReaderEvents_ReplyTimeoutEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Helpers created by add_ReplyTimeout have this field set; all others are
                        // skipped.
                        if ((null != sinkHelper.m_ReplyTimeoutDelegate) && (sinkHelper.m_ReplyTimeoutDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            // With the break, at most one helper is removed per call.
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
        /// <summary>
        /// Registers an InstrumentErrorOccurred handler through lazy Init and a new advised helper.
        /// </summary>
        public void add_InstrumentErrorOccurred(_IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // If Advise throws, the exception leaves the method after the finally block runs,
                // and the list is unchanged.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_InstrumentErrorOccurredDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one InstrumentErrorOccurred registration, leaving the connection point open
        /// while any helper remains.
        /// </summary>
        public void remove_InstrumentErrorOccurred(_IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    // The count covers every event, so the release test below reflects all
                    // subscriptions, not just this event.
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_InstrumentErrorOccurredDelegate) && (sinkHelper.m_InstrumentErrorOccurredDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                // The release happens inside the monitor, so no add_ can use the
                                // connection point while it is being released.
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a DownloadFirmwareProgress handler with its own helper, as for every other
        /// event.
        /// </summary>
        public void add_DownloadFirmwareProgress(_IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // Advise requires a live connection point, which the null test and Init above
                // guarantee unless Init threw.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_DownloadFirmwareProgressDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one DownloadFirmwareProgress registration; a value never added leaves everything
        /// unchanged.
        /// </summary>
        public void remove_DownloadFirmwareProgress(_IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        // Only helpers whose DownloadFirmwareProgress field is set can match.
                        if ((null != sinkHelper.m_DownloadFirmwareProgressDelegate) && (sinkHelper.m_DownloadFirmwareProgressDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
                            // Stops after the first match, so duplicate registrations are removed
                            // one call at a time.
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
        /// <summary>
        /// Registers a NewPacketReceived handler. CanHandleNewPacketReceived is a separate event
        /// with its own add_ method and helper field.
        /// </summary>
        public void add_NewPacketReceived(_IDAQBioReaderEvents_NewPacketReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // A new cookie per call, stored in the helper below.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_NewPacketReceivedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one NewPacketReceived registration. It never touches helpers added through
        /// add_CanHandleNewPacketReceived.
        /// </summary>
        public void remove_NewPacketReceived(_IDAQBioReaderEvents_NewPacketReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_NewPacketReceivedDelegate) && (sinkHelper.m_NewPacketReceivedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            // Unadvise runs after RemoveAt, while the lock is still held, so no
                            // other thread sees the helper listed after its subscription ends.
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers an IdnChanged handler with one new helper and one Advise.
        /// </summary>
        public void add_IdnChanged(_IDAQBioReaderEvents_IdnChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                // The connection point returns the cookie; this code does not interpret its value.
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_IdnChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one IdnChanged registration, releasing the connection point if it was the last
        /// helper of any event.
        /// </summary>
        public void remove_IdnChanged(_IDAQBioReaderEvents_IdnChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_IdnChangedDelegate) && (sinkHelper.m_IdnChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            // Example: a single IdnChanged handler gives iMax 1, so removing it
                            // releases the connection point, and the next add_ of any event runs
                            // Init.
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a TestRunningStatusChanged handler; the lazy Init, the Advise and the list
        /// append all happen under the instance monitor.
        /// </summary>
        public void add_TestRunningStatusChanged(_IDAQBioReaderEvents_TestRunningStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_TestRunningStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes the first helper whose TestRunningStatusChanged delegate equals value, using the
        /// pre-removal count to decide on release.
        /// </summary>
        public void remove_TestRunningStatusChanged(_IDAQBioReaderEvents_TestRunningStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_TestRunningStatusChangedDelegate) && (sinkHelper.m_TestRunningStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a LidOpenStatusChanged handler. Adding the same delegate twice yields two
        /// helpers and two cookies.
        /// </summary>
        public void add_LidOpenStatusChanged(_IDAQBioReaderEvents_LidOpenStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_LidOpenStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one LidOpenStatusChanged registration; with duplicates, the earliest one added
        /// is removed.
        /// </summary>
        public void remove_LidOpenStatusChanged(_IDAQBioReaderEvents_LidOpenStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_LidOpenStatusChangedDelegate) && (sinkHelper.m_LidOpenStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a ChipPresentStatusChanged handler with its own advised helper.
        /// </summary>
        public void add_ChipPresentStatusChanged(_IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_ChipPresentStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one ChipPresentStatusChanged registration; if the list is null or nothing
        /// matches, the call has no effect.
        /// </summary>
        public void remove_ChipPresentStatusChanged(_IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_ChipPresentStatusChangedDelegate) && (sinkHelper.m_ChipPresentStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a NoStartStatusChanged handler. The connection point is looked up first if no
        /// subscription currently exists.
        /// </summary>
        public void add_NoStartStatusChanged(_IDAQBioReaderEvents_NoStartStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_NoStartStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one NoStartStatusChanged registration and unadvises it with its stored cookie.
        /// </summary>
        public void remove_NoStartStatusChanged(_IDAQBioReaderEvents_NoStartStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_NoStartStatusChangedDelegate) && (sinkHelper.m_NoStartStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a HeaterOnStatusChanged handler, one helper and one cookie per call.
        /// </summary>
        public void add_HeaterOnStatusChanged(_IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_HeaterOnStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one HeaterOnStatusChanged registration, matched by delegate equality on that
        /// field alone.
        /// </summary>
        public void remove_HeaterOnStatusChanged(_IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_HeaterOnStatusChangedDelegate) && (sinkHelper.m_HeaterOnStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a RedLaserOnStatusChanged handler under the shared instance monitor.
        /// </summary>
        public void add_RedLaserOnStatusChanged(_IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_RedLaserOnStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one RedLaserOnStatusChanged registration; the connection point is released only
        /// when the list held just that helper.
        /// </summary>
        public void remove_RedLaserOnStatusChanged(_IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_RedLaserOnStatusChangedDelegate) && (sinkHelper.m_RedLaserOnStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a BlueLedOnStatusChanged handler with its own helper and cookie.
        /// </summary>
        public void add_BlueLedOnStatusChanged(_IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_BlueLedOnStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one BlueLedOnStatusChanged registration; the break keeps the loop from reading
        /// past the shortened list.
        /// </summary>
        public void remove_BlueLedOnStatusChanged(_IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_BlueLedOnStatusChangedDelegate) && (sinkHelper.m_BlueLedOnStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a CurrentScriptStepStatusChanged handler, running Init first if the connection
        /// point is null.
        /// </summary>
        public void add_CurrentScriptStepStatusChanged(_IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_CurrentScriptStepStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one CurrentScriptStepStatusChanged registration; helpers for other events are
        /// never touched.
        /// </summary>
        public void remove_CurrentScriptStepStatusChanged(_IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_CurrentScriptStepStatusChangedDelegate) && (sinkHelper.m_CurrentScriptStepStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a NumErrorsStatusChanged handler using the same lazy Init and per-call Advise.
        /// </summary>
        public void add_NumErrorsStatusChanged(_IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_NumErrorsStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one NumErrorsStatusChanged registration; a repeated call with the same value
        /// removes the next duplicate, if any.
        /// </summary>
        public void remove_NumErrorsStatusChanged(_IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_NumErrorsStatusChangedDelegate) && (sinkHelper.m_NumErrorsStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a TestPropertyStatusChanged handler; if Advise fails, nothing is recorded.
        /// </summary>
        public void add_TestPropertyStatusChanged(_IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_TestPropertyStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one TestPropertyStatusChanged registration, releasing the shared connection
        /// point after the last helper of any event.
        /// </summary>
        public void remove_TestPropertyStatusChanged(_IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_TestPropertyStatusChangedDelegate) && (sinkHelper.m_TestPropertyStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a NotReadyStatusChanged handler with a new helper appended at the end of the
        /// shared list.
        /// </summary>
        public void add_NotReadyStatusChanged(_IDAQBioReaderEvents_NotReadyStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_NotReadyStatusChangedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one NotReadyStatusChanged registration, scanning from the oldest helper forward.
        /// </summary>
        public void remove_NotReadyStatusChanged(_IDAQBioReaderEvents_NotReadyStatusChangedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_NotReadyStatusChangedDelegate) && (sinkHelper.m_NotReadyStatusChangedDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a ProgressTask handler. Its helper is ended later by remove_ProgressTask or by
        /// Dispose.
        /// </summary>
        public void add_ProgressTask(_IDAQBioReaderEvents_ProgressTaskEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_ProgressTaskDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one ProgressTask registration; calling it when nothing is subscribed does
        /// nothing.
        /// </summary>
        public void remove_ProgressTask(_IDAQBioReaderEvents_ProgressTaskEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_ProgressTaskDelegate) && (sinkHelper.m_ProgressTaskDelegate.Equals(value)))
                        {
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        /// <summary>
        /// Registers a CanHandleNewPacketReceived handler, kept apart from NewPacketReceived by its
        /// own delegate field.
        /// </summary>
        public void add_CanHandleNewPacketReceived(_IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            try
            {
                if (null == m_ConnectionPoint)
                {
                    Init();
                }
                _IDAQBioReaderEvents_SinkHelper oSink = new _IDAQBioReaderEvents_SinkHelper();
                int cookie = 0;
                m_ConnectionPoint.Advise(oSink, out cookie);
                oSink.m_dwCookie = cookie;
                oSink.m_CanHandleNewPacketReceivedDelegate = value;
                m_aEventSinkHelpers.Add(oSink);
            }
            finally
            {
                System.Threading.Monitor.Exit(this);
            }
        }
        /// <summary>
        /// Removes one CanHandleNewPacketReceived registration, matched only on
        /// m_CanHandleNewPacketReceivedDelegate.
        /// </summary>
        public void remove_CanHandleNewPacketReceived(_IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler value)
        {
            System.Threading.Monitor.Enter(this);
            int iMax;
            int index;
            try
            {
                if (null != m_aEventSinkHelpers)
                {
                    iMax = m_aEventSinkHelpers.Count;
                    for (index = 0; index < iMax; ++index)
                    {
                        _IDAQBioReaderEvents_SinkHelper sinkHelper = (_IDAQBioReaderEvents_SinkHelper)m_aEventSinkHelpers[index];
                        if ((null != sinkHelper.m_CanHandleNewPacketReceivedDelegate) && (sinkHelper.m_CanHandleNewPacketReceivedDelegate.Equals(value)))
                        {
                            // As in every remove_ method, the list shrinks before the release
                            // test, which is why the test uses the earlier count in iMax.
                            m_aEventSinkHelpers.RemoveAt(index);
                            m_ConnectionPoint.Unadvise(sinkHelper.m_dwCookie);
                            if (iMax <= 1)
                            {
                                Marshal.ReleaseComObject(m_ConnectionPoint);
                                this.m_ConnectionPoint = null;
                                this.m_aEventSinkHelpers = null;
                            }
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
        #endregion
        #region IDisposable Members
#pragma warning disable 169
        /// <summary>
        /// Only casts and stores the container; no connection point is looked up until the first
        /// add_ call. An object that does not implement IConnectionPointContainer fails the cast
        /// here with InvalidCastException.
        /// </summary>
        public _IDAQBioReaderEvents_EventProvider(Object container)
        {
            // Kept for the lifetime of the provider, so Init can run again after any release.
            m_ConnectionPointContainer = (IConnectionPointContainer)container;
        }

        /// <summary>
        /// Unadvises every sink and releases the connection point. GC.SuppressFinalize then keeps
        /// the runtime from running a finalizer for the same object.
        /// </summary>
        public void Dispose()
        {
            // lock(this) takes the same monitor the add_ and remove_ methods enter, so disposal
            // waits for any subscribe or unsubscribe already in progress.
            lock (this)
            {
                // Null if nothing was ever subscribed, after the last handler was removed, or
                // after an earlier Dispose. A repeated Dispose then only calls SuppressFinalize.
                if (m_ConnectionPoint != null)
                {
                    // Unadvises every helper still listed, including any holding a null delegate
                    // that no remove_ call could match.
                    foreach (_IDAQBioReaderEvents_SinkHelper sink in m_aEventSinkHelpers)
                    {
                        // Each cookie ends exactly the subscription made by the Advise that
                        // returned it.
                        m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                    }
                    // Released only after every sink is unadvised, because Unadvise is called
                    // through this reference.
                    Marshal.ReleaseComObject(m_ConnectionPoint);
                    m_ConnectionPoint = null;
                    // The container reference stays, so an add_ call after Dispose would run Init
                    // and subscribe again.
                    m_aEventSinkHelpers = null;
                }
            }
            System.GC.SuppressFinalize(this);
        }
#pragma warning restore 169
        #endregion
    }
}
