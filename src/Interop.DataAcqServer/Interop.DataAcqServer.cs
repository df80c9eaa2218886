/*
 * Bridges COM connection-point events from a data acquisition server to .NET code. An event
 * provider takes an object that must implement IConnectionPointContainer, looks up one connection
 * point by interface ID, and keeps a list of sink helpers, each carrying the cookie of its
 * subscription. Disposing the provider unadvises every listed sink by that cookie and then
 * releases the connection point. The sink helpers are the objects COM calls back: the
 * instrument-control sink hands each notification to a matching delegate field when one is set and
 * otherwise does nothing.
 */
namespace Interop.DataAcqServer
{
    using System;
    using System.Collections;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// Sink for the instrument options event interface; here it carries only the subscription
    /// cookie that the provider's Dispose passes to Unadvise.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _IInstrumentOptionsEvents_SinkHelper : _IInstrumentOptionsEvents
    {
        /// <summary>
        /// Identifies this sink's subscription on the connection point; it stays 0 from
        /// construction until assigned.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Internal, so sink instances can only be created from within this assembly.
        /// </summary>
        internal _IInstrumentOptionsEvents_SinkHelper()
        {
            this.m_dwCookie = 0;
        }
    }

    internal sealed partial class _IInstrumentOptionsEvents_EventProvider : _IInstrumentOptionsEvents_Event, IDisposable
    {
        /// <summary>
        /// Null until Init stores the found connection point, and null again once Dispose releases
        /// it; Dispose tests it before unadvising.
        /// </summary>
        private IConnectionPoint m_ConnectionPoint;
        private IConnectionPointContainer m_ConnectionPointContainer;
        /// <summary>
        /// Untyped list, so it must hold only _IInstrumentOptionsEvents_SinkHelper objects, because
        /// the foreach in Dispose casts each element to that type and throws on anything else.
        /// </summary>
        private ArrayList m_aEventSinkHelpers;

        private void Init()
        {
            IConnectionPoint ppCP = null;
            // Interface ID of the event interface whose connection point is requested, built from
            // its 16 raw bytes.
            Guid riid = new Guid(new byte[] { 
                0x13, 3, 0x15, 0xc9, 0xdb, 0x79, 0xcd, 70, 0xa7, 0x5b, 0x2c, 0x9e, 12, 10, 0x11, 0x66
             });
            // The ComTypes signature returns void, so a failing HRESULT surfaces as an exception
            // and leaves the connection point and sink list unset.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref riid, out ppCP);
            this.m_ConnectionPoint = ppCP;
            // Created right after the connection point is stored, so whenever Dispose sees a
            // non-null connection point the list it iterates exists.
            this.m_aEventSinkHelpers = new ArrayList();
        }

        public _IInstrumentOptionsEvents_EventProvider(object pContainer)
        {
            // An object that lacks IConnectionPointContainer fails here with InvalidCastException;
            // the connection point itself is only looked up in Init.
            this.m_ConnectionPointContainer = (IConnectionPointContainer) pContainer;
        }

        public void Dispose()
        {
            // Dispose unadvises every sink and releases the connection point deterministically,
            // then suppresses the finalizer so that cleanup does not run a second time.
            lock (this)
            {
                // A null connection point, never found or already released, turns this block into
                // a no-op, so a second Dispose does not unadvise again.
                if (this.m_ConnectionPoint != null)
                {
                    foreach (_IInstrumentOptionsEvents_SinkHelper sink in this.m_aEventSinkHelpers)
                    {
                        // Unadvise is called through the connection point, which is why every sink
                        // is unadvised before the point is released below.
                        this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                    }
                    Marshal.ReleaseComObject(this.m_ConnectionPoint);
                    this.m_ConnectionPoint = null;
                }
            }
            GC.SuppressFinalize(this);
        }
    }

    /// <summary>
    /// Sink for the instrument-control notification interface; COM calls its methods, and each
    /// passes its arguments unchanged to one public delegate field, so subscribing to a
    /// notification means assigning that field.
    /// </summary>
    [ClassInterface(ClassInterfaceType.None), TypeLibType(TypeLibTypeFlags.FHidden)]
    public sealed class _IDAQInstrumentControlNotify_SinkHelper : _IDAQInstrumentControlNotify
    {
        /// <summary>
        /// One delegate per notification method; while a field is null its notification is dropped.
        /// </summary>
        public _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler m_DownloadScriptProgressDelegate;
        public _IDAQInstrumentControlNotify_StatusChangedEventHandler m_StatusChangedDelegate;
        public _IDAQInstrumentControlNotify_OnErrorEventHandler m_OnErrorDelegate;
        public _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler m_InstrumentWentOfflineDelegate;
        public _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler m_InstrumentWentOnlineDelegate;
        public _IDAQInstrumentControlNotify_ReplyReceivedEventHandler m_ReplyReceivedDelegate;
        public _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler m_ReplyTimeoutDelegate;
        public _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler m_InstrumentErrorOccurredDelegate;
        public _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler m_NewPacketReceivedDelegate;
        public _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler m_DownloadFirmwareProgressDelegate;
        public _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler m_UserInteractionRequiredDelegate;
        public _IDAQInstrumentControlNotify_RunStateChangedEventHandler m_RunStateChangedDelegate;
        public _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler m_AcquireStateChangedDelegate;
        public _IDAQInstrumentControlNotify_QueryClientPIDEventHandler m_QueryClientPIDDelegate;
        public _IDAQInstrumentControlNotify_ClamShellChangedEventHandler m_ClamShellChangedDelegate;
        /// <summary>
        /// Subscription cookie for this sink, 0 until assigned.
        /// </summary>
        public int m_dwCookie;

        /// <summary>
        /// Like every callback below, invokes its delegate only when one is assigned and otherwise
        /// returns without effect to the COM caller.
        /// </summary>
        public void DownloadScriptProgress(int hConn, int value, int max)
        {
            if (this.m_DownloadScriptProgressDelegate != null)
            {
                this.m_DownloadScriptProgressDelegate(hConn, value, max);
            }
        }

        /// <summary>
        /// The status object is another interop type and is forwarded as received, without being
        /// inspected here.
        /// </summary>
        public void StatusChanged(int hConn, Interop.BioReader.IDAQReaderStatus pStatus)
        {
            if (this.m_StatusChangedDelegate != null)
            {
                this.m_StatusChangedDelegate(hConn, pStatus);
            }
        }

        public void OnError(int hConn, int number, int level, string description)
        {
            if (this.m_OnErrorDelegate != null)
            {
                this.m_OnErrorDelegate(hConn, number, level, description);
            }
        }

        public void InstrumentWentOffline(int hConn)
        {
            if (this.m_InstrumentWentOfflineDelegate != null)
            {
                this.m_InstrumentWentOfflineDelegate(hConn);
            }
        }

        /// <summary>
        /// All eight arguments pass through in the same order, downloadedFirmware included.
        /// </summary>
        public void InstrumentWentOnline(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware)
        {
            if (this.m_InstrumentWentOnlineDelegate != null)
            {
                this.m_InstrumentWentOnlineDelegate(hConn, fw, productId, serialNum, clamShell, company, instName, downloadedFirmware);
            }
        }

        public void ReplyReceived(int hConn, string reply)
        {
            if (this.m_ReplyReceivedDelegate != null)
            {
                this.m_ReplyReceivedDelegate(hConn, reply);
            }
        }

        public void ReplyTimeout(int hConn, string reply)
        {
            if (this.m_ReplyTimeoutDelegate != null)
            {
                this.m_ReplyTimeoutDelegate(hConn, reply);
            }
        }

        public void InstrumentErrorOccurred(int hConn, string desc, int errorCode, int errorLevel)
        {
            if (this.m_InstrumentErrorOccurredDelegate != null)
            {
                this.m_InstrumentErrorOccurredDelegate(hConn, desc, errorCode, errorLevel);
            }
        }

        public void NewPacketReceived(int hConn, string packet)
        {
            if (this.m_NewPacketReceivedDelegate != null)
            {
                this.m_NewPacketReceivedDelegate(hConn, packet);
            }
        }

        public void DownloadFirmwareProgress(int hConn, int value, int max, string description)
        {
            if (this.m_DownloadFirmwareProgressDelegate != null)
            {
                this.m_DownloadFirmwareProgressDelegate(hConn, value, max, description);
            }
        }

        public void UserInteractionRequired(int hConn, string strPrompt, int nButtons, string strTitle, string strHelpFile, int lContext)
        {
            if (this.m_UserInteractionRequiredDelegate != null)
            {
                this.m_UserInteractionRequiredDelegate(hConn, strPrompt, nButtons, strTitle, strHelpFile, lContext);
            }
        }

        public void RunStateChanged(int hConn, DAQS_RUN_STATE previousState, DAQS_RUN_STATE currentState)
        {
            if (this.m_RunStateChangedDelegate != null)
            {
                this.m_RunStateChangedDelegate(hConn, previousState, currentState);
            }
        }

        public void AcquireStateChanged(int hConn, DAQ_ACQUIRE_STATE previousState, DAQ_ACQUIRE_STATE currentState)
        {
            if (this.m_AcquireStateChangedDelegate != null)
            {
                this.m_AcquireStateChangedDelegate(hConn, previousState, currentState);
            }
        }

        /// <summary>
        /// clientPID is by reference, so a handler can write the value the COM caller reads back;
        /// with no handler the caller gets its own value back unchanged.
        /// </summary>
        public void QueryClientPID(ref int clientPID)
        {
            if (this.m_QueryClientPIDDelegate != null)
            {
                this.m_QueryClientPIDDelegate(ref clientPID);
            }
        }

        public void ClamShellChanged(int hConn, string prevClamShell, string currClamShell)
        {
            if (this.m_ClamShellChangedDelegate != null)
            {
                this.m_ClamShellChangedDelegate(hConn, prevClamShell, currClamShell);
            }
        }

        /// <summary>
        /// Starts with cookie 0 and every delegate null, so each notification is ignored until its
        /// field is assigned; these assignments match the defaults the runtime already gives
        /// fields.
        /// </summary>
        internal _IDAQInstrumentControlNotify_SinkHelper()
        {
            this.m_dwCookie = 0;
            this.m_DownloadScriptProgressDelegate = null;
            this.m_StatusChangedDelegate = null;
            this.m_OnErrorDelegate = null;
            this.m_InstrumentWentOfflineDelegate = null;
            this.m_InstrumentWentOnlineDelegate = null;
            this.m_ReplyReceivedDelegate = null;
            this.m_ReplyTimeoutDelegate = null;
            this.m_InstrumentErrorOccurredDelegate = null;
            this.m_NewPacketReceivedDelegate = null;
            this.m_DownloadFirmwareProgressDelegate = null;
            this.m_UserInteractionRequiredDelegate = null;
            this.m_RunStateChangedDelegate = null;
            this.m_AcquireStateChangedDelegate = null;
            this.m_QueryClientPIDDelegate = null;
            this.m_ClamShellChangedDelegate = null;
        }
    }
}
