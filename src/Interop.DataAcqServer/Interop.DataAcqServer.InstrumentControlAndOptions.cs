/*
 * Connects a client to the acquisition server and to the events it raises. InstrumentControlClass
 * creates the server object, finds its connection point for _IDAQInstrumentControlNotify and
 * advises one sink helper. The server then calls the sink, and the sink invokes whatever delegates
 * the class's events have stored in it. Handlers can therefore be attached or removed at any time
 * after construction without touching the server. The options interfaces describe the instrument's
 * optional hardware, and the event provider maps each event of _IDAQInstrumentControlNotify_Event
 * to its add_ and remove_ methods.
 */
namespace Interop.DataAcqServer
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The callback interface a client hands to Advice, InitConnection2, TryGoingOnline or Open; the
    /// server calls it for the events of that connection. The optional defaults are those of the
    /// VB implementations.
    /// </summary>
    [ComImport, Guid("1E5DA4B1-B398-11D6-8AE7-0050DA2EBF46"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), TypeLibType(TypeLibTypeFlags.FOleAutomation)]
    public interface IDAQInstrumentControlNotify
    {
        /// <summary>
        /// InterfaceIsIUnknown means the server calls these methods by vtable slot, so their order
        /// and signatures must match the server's definition. Reordering, inserting or removing a
        /// member sends calls to the wrong method.
        /// </summary>
        void DownloadScriptProgress(int hConn, int value, int max);
        void StatusChanged(int hConn, Interop.BioReader.IDAQReaderStatus pStatus);
        void OnError(int hConn, int number, int level, string description);
        void InstrumentWentOffline(int hConn);
        void InstrumentWentOnline(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware);
        void ReplyReceived(int hConn, string reply);
        void ReplyTimeout(int hConn, string reply);
        void InstrumentErrorOccurred(int hConn, string desc, int errorCode, int errorLevel);
        void NewPacketReceived(int hConn, string packet);
        void DownloadFirmwareProgress(int hConn, int value, int max, string description);
        /// <summary>
        /// The optional values are filled in at the call site by C# callers only. A call arriving
        /// from the server carries all six arguments.
        /// </summary>
        void UserInteractionRequired(int hConn, string strPrompt, int nButtons = 0, string strTitle = "Data Acquisition Server", string strHelpFile = "", int lContext = 1000);
        /// <summary>
        /// Both the previous and the current state are passed, so a handler can act on a transition
        /// such as DAQS_RUNNING (8) to DAQS_COMPLETED (11) without tracking the last state itself.
        /// </summary>
        void RunStateChanged(int hConn, DAQS_RUN_STATE previousState, DAQS_RUN_STATE currentState);
        void AcquireStateChanged(int hConn, DAQ_ACQUIRE_STATE previousState, DAQ_ACQUIRE_STATE currentState);
        /// <summary>
        /// This is the one callback without an hConn. The implementer writes its process id into
        /// clientPID, and the server reads the value back after the call returns.
        /// </summary>
        void QueryClientPID(ref int clientPID);
        void ClamShellChanged(int hConn, string prevClamShell, string currClamShell);
    }

    /// <summary>The coclass interface: VB's New InstrumentControl creates InstrumentControlClass.</summary>
    [ComImport, Guid("1E5DA4AF-B398-11D6-8AE7-0050DA2EBF46"), CoClass(typeof(InstrumentControlClass))]
    public interface InstrumentControl : IDAQInstrumentControl, _IDAQInstrumentControlNotify_Event
    {
    }

    /// <summary>The options of the instrument on a connection (GetInstrumentOptions).</summary>
    [ComImport, Guid("C9150312-79DB-46CD-A75B-2C9E0C0A1166"), TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable)]
    public interface IInstrumentOptions
    {
        /// <summary>
        /// The property is read-only. Late-bound callers reach it by DispId 1, which must stay
        /// fixed.
        /// </summary>
        [DispId(1)] bool HighTemperatureHeaterPlate { get; }
    }

    /// <summary>
    /// This interface shares IInstrumentOptions' GUID but has no CoClass attribute, so C# cannot
    /// create it with new. A caller gets an instance from the server instead.
    /// </summary>
    [ComImport, Guid("C9150312-79DB-46CD-A75B-2C9E0C0A1166")]
    public interface InstrumentOptions : IInstrumentOptions, _IInstrumentOptionsEvents_Event
    {
    }

    /// <summary>
    /// The dispinterface declares no methods, so the server has nothing to raise on it.
    /// </summary>
    [ComImport, Guid("C9150313-79DB-46CD-A75B-2C9E0C0A1166"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IInstrumentOptionsEvents
    {
    }

    /// <summary>
    /// With an empty source interface this declares no events, so InstrumentOptions exposes none.
    /// </summary>
    [ComEventInterface(typeof(_IInstrumentOptionsEvents), typeof(_IInstrumentOptionsEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _IInstrumentOptionsEvents_Event
    {
    }

    public partial class InstrumentControlClass
    {
        /// <summary>
        /// The acquisition server stand-in, created by its ProgId (there is no COM here). Every
        /// member forwards to it; the class's events come back through one sink advised on its
        /// connection point, and each event adds its handler to that sink.
        /// </summary>
        private readonly dynamic m_server;
        /// <summary>
        /// Field initializers run before the constructor body, so the sink already exists when
        /// Advise is called. Every event of this class shares this one instance. Its m_dwCookie
        /// receives the connection cookie, which is the value IConnectionPoint.Unadvise needs.
        /// </summary>
        private readonly _IDAQInstrumentControlNotify_SinkHelper m_sink = new _IDAQInstrumentControlNotify_SinkHelper();

        /// <summary>
        /// The order is fixed: create the server, find the connection point, then advise. If the
        /// ProgId cannot be created, CreateObject throws. If the server object is not an
        /// IConnectionPointContainer, the cast throws InvalidCastException.
        /// </summary>
        public InstrumentControlClass()
        {
            m_server = Microsoft.VisualBasic.Interaction.CreateObject("DataAcqServer.InstrumentControl", "");
            // typeof(...).GUID reads the interface's Guid attribute. That value is the IID the
            // server's connection point is looked up by.
            Guid iid = typeof(_IDAQInstrumentControlNotify).GUID;
            ((IConnectionPointContainer)m_server).FindConnectionPoint(ref iid, out IConnectionPoint cp);
            // Without this call the server never reaches the sink, and no handler fires however
            // many are attached.
            cp.Advise(m_sink, out m_sink.m_dwCookie);
        }

        /// <summary>The id of the server's process; clients poll it to see whether the server is alive.</summary>
        public virtual int PID { get { return (int)m_server.PID; } }

        /// <summary>
        /// Each accessor only combines or removes a delegate in m_sink's field and never calls the
        /// server, so the connection stays advised even with no handlers. Removing a handler that
        /// was never added leaves the field unchanged, because delegate removal returns the
        /// original when there is no match.
        /// </summary>
        public virtual event _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler DownloadScriptProgress { add { m_sink.m_DownloadScriptProgressDelegate += value; } remove { m_sink.m_DownloadScriptProgressDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_StatusChangedEventHandler StatusChanged { add { m_sink.m_StatusChangedDelegate += value; } remove { m_sink.m_StatusChangedDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_OnErrorEventHandler OnError { add { m_sink.m_OnErrorDelegate += value; } remove { m_sink.m_OnErrorDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler InstrumentWentOffline { add { m_sink.m_InstrumentWentOfflineDelegate += value; } remove { m_sink.m_InstrumentWentOfflineDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler InstrumentWentOnline { add { m_sink.m_InstrumentWentOnlineDelegate += value; } remove { m_sink.m_InstrumentWentOnlineDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_ReplyReceivedEventHandler ReplyReceived { add { m_sink.m_ReplyReceivedDelegate += value; } remove { m_sink.m_ReplyReceivedDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler ReplyTimeout { add { m_sink.m_ReplyTimeoutDelegate += value; } remove { m_sink.m_ReplyTimeoutDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler InstrumentErrorOccurred { add { m_sink.m_InstrumentErrorOccurredDelegate += value; } remove { m_sink.m_InstrumentErrorOccurredDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler NewPacketReceived { add { m_sink.m_NewPacketReceivedDelegate += value; } remove { m_sink.m_NewPacketReceivedDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler DownloadFirmwareProgress { add { m_sink.m_DownloadFirmwareProgressDelegate += value; } remove { m_sink.m_DownloadFirmwareProgressDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler UserInteractionRequired { add { m_sink.m_UserInteractionRequiredDelegate += value; } remove { m_sink.m_UserInteractionRequiredDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_RunStateChangedEventHandler RunStateChanged { add { m_sink.m_RunStateChangedDelegate += value; } remove { m_sink.m_RunStateChangedDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler AcquireStateChanged { add { m_sink.m_AcquireStateChangedDelegate += value; } remove { m_sink.m_AcquireStateChangedDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_QueryClientPIDEventHandler QueryClientPID { add { m_sink.m_QueryClientPIDDelegate += value; } remove { m_sink.m_QueryClientPIDDelegate -= value; } }
        public virtual event _IDAQInstrumentControlNotify_ClamShellChangedEventHandler ClamShellChanged { add { m_sink.m_ClamShellChangedDelegate += value; } remove { m_sink.m_ClamShellChangedDelegate -= value; } }
    }

    /// <summary>
    /// The provider's add_/remove_ methods become the accessors of the interface's events.
    /// </summary>
    internal sealed partial class _IDAQInstrumentControlNotify_EventProvider
    {
        /// <summary>
        /// These explicit implementations are reachable only through a
        /// _IDAQInstrumentControlNotify_Event reference. Each one forwards to the matching add_ or
        /// remove_ method of this partial class's other part.
        /// </summary>
        event _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler _IDAQInstrumentControlNotify_Event.DownloadScriptProgress { add { add_DownloadScriptProgress(value); } remove { remove_DownloadScriptProgress(value); } }
        event _IDAQInstrumentControlNotify_StatusChangedEventHandler _IDAQInstrumentControlNotify_Event.StatusChanged { add { add_StatusChanged(value); } remove { remove_StatusChanged(value); } }
        event _IDAQInstrumentControlNotify_OnErrorEventHandler _IDAQInstrumentControlNotify_Event.OnError { add { add_OnError(value); } remove { remove_OnError(value); } }
        event _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler _IDAQInstrumentControlNotify_Event.InstrumentWentOffline { add { add_InstrumentWentOffline(value); } remove { remove_InstrumentWentOffline(value); } }
        event _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler _IDAQInstrumentControlNotify_Event.InstrumentWentOnline { add { add_InstrumentWentOnline(value); } remove { remove_InstrumentWentOnline(value); } }
        event _IDAQInstrumentControlNotify_ReplyReceivedEventHandler _IDAQInstrumentControlNotify_Event.ReplyReceived { add { add_ReplyReceived(value); } remove { remove_ReplyReceived(value); } }
        event _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler _IDAQInstrumentControlNotify_Event.ReplyTimeout { add { add_ReplyTimeout(value); } remove { remove_ReplyTimeout(value); } }
        event _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler _IDAQInstrumentControlNotify_Event.InstrumentErrorOccurred { add { add_InstrumentErrorOccurred(value); } remove { remove_InstrumentErrorOccurred(value); } }
        event _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler _IDAQInstrumentControlNotify_Event.NewPacketReceived { add { add_NewPacketReceived(value); } remove { remove_NewPacketReceived(value); } }
        event _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler _IDAQInstrumentControlNotify_Event.DownloadFirmwareProgress { add { add_DownloadFirmwareProgress(value); } remove { remove_DownloadFirmwareProgress(value); } }
        event _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler _IDAQInstrumentControlNotify_Event.UserInteractionRequired { add { add_UserInteractionRequired(value); } remove { remove_UserInteractionRequired(value); } }
        event _IDAQInstrumentControlNotify_RunStateChangedEventHandler _IDAQInstrumentControlNotify_Event.RunStateChanged { add { add_RunStateChanged(value); } remove { remove_RunStateChanged(value); } }
        event _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler _IDAQInstrumentControlNotify_Event.AcquireStateChanged { add { add_AcquireStateChanged(value); } remove { remove_AcquireStateChanged(value); } }
        event _IDAQInstrumentControlNotify_QueryClientPIDEventHandler _IDAQInstrumentControlNotify_Event.QueryClientPID { add { add_QueryClientPID(value); } remove { remove_QueryClientPID(value); } }
        event _IDAQInstrumentControlNotify_ClamShellChangedEventHandler _IDAQInstrumentControlNotify_Event.ClamShellChanged { add { add_ClamShellChanged(value); } remove { remove_ClamShellChanged(value); } }
    }
}
