/*
 * Declares the managed side of the bio reader's COM event connection. The reader fires each
 * notification through IDispatch on _IDAQBioReaderEvents, choosing the method by its DispId.
 * _IDAQBioReaderEvents_Event exposes the same notifications as .NET events. Its ComEventInterface
 * attribute names _IDAQBioReaderEvents_EventProvider as the type behind those events. The
 * provider's explicit event accessors pass every subscription and unsubscription to add_ and
 * remove_ methods of the same name. DAQBioReader combines the method interface and the event
 * interface, so one reference serves both calls and subscriptions.
 */
namespace Interop.BioReader
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;

    /// <summary>
    /// The coclass interface: VB's New DAQBioReader and WithEvents bind to it.
    /// </summary>
    [ComImport, Guid("42058061-CC17-11D6-8AEF-00010236D807"), CoClass(typeof(DAQBioReaderClass))]
    public interface DAQBioReader : IDAQBioReader, _IDAQBioReaderEvents_Event
    {
    }

    /// <summary>
    /// The reader's source interface; the sink helper implements it and the reader calls it.
    /// </summary>
    [ComImport, Guid("42058060-CC17-11D6-8AEF-00010236D807"), InterfaceType(ComInterfaceType.InterfaceIsIDispatch), TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IDAQBioReaderEvents
    {
        /// <summary>
        /// Because the interface is dispatch-only, the reader reaches each method by DispId, not by
        /// vtable slot. These ids, 1 through 24, must match the ones the reader fires. Reordering
        /// members is harmless, but renumbering them stops delivery.
        /// </summary>
        [DispId(1)] void DownloadScriptProgress(int value, int maxVal);
        /// <summary>
        /// The status arrives as an IDAQReaderStatus object, so handlers read the flags through its
        /// properties rather than from separate arguments.
        /// </summary>
        [DispId(2)] void StatusChanged(IDAQReaderStatus pStatus);
        /// <summary>
        /// OnError and InstrumentErrorOccurred both report errors but order their arguments
        /// differently: the number comes first here, and the description comes first there.
        /// </summary>
        [DispId(3)] void OnError(int errNum, int level, string err);
        [DispId(4)] void InstrumentWentOffline();
        /// <summary>
        /// downloadRequired is the only argument that is not a string. The six strings are the same
        /// identity fields, in the same order, as the out parameters of GetIdn.
        /// </summary>
        [DispId(5)] void InstrumentWentOnline(string firmware, string productId, string serialNum, string clamShell, string company, string instName, bool downloadRequired);
        [DispId(6)] void ReplyReceived(string reply);
        [DispId(7)] void ReplyTimeout(string reply);
        [DispId(8)] void InstrumentErrorOccurred(string desc, int errorCode, int errorLevel);
        /// <summary>
        /// Unlike DownloadScriptProgress, firmware progress also carries a description string along
        /// with value and maxVal.
        /// </summary>
        [DispId(9)] void DownloadFirmwareProgress(int value, int maxVal, string description);
        /// <summary>
        /// The packet is a single byte passed by reference, and dwLength is an unsigned count
        /// reported by the reader.
        /// </summary>
        [DispId(10)] void NewPacketReceived(ref byte pPacket, uint dwLength);
        /// <summary>
        /// Carries the same six identity strings as InstrumentWentOnline, but without the download
        /// flag.
        /// </summary>
        [DispId(11)] void IdnChanged(string firmware, string productId, string serialNum, string clamShell, string company, string instName);
        [DispId(12)] void TestRunningStatusChanged(bool newValue);
        [DispId(13)] void LidOpenStatusChanged(bool newValue);
        [DispId(14)] void ChipPresentStatusChanged(bool newVal);
        [DispId(15)] void NoStartStatusChanged(bool newVal);
        [DispId(16)] void HeaterOnStatusChanged(bool newVal);
        [DispId(17)] void RedLaserOnStatusChanged(bool newVal);
        [DispId(18)] void BlueLedOnStatusChanged(bool newVal);
        /// <summary>
        /// The status-changed methods with int arguments pass both the previous and the new value,
        /// while the bool ones pass only the new value.
        /// </summary>
        [DispId(19)] void CurrentScriptStepStatusChanged(int prevVal, int newVal);
        [DispId(20)] void NumErrorsStatusChanged(int prevVal, int newVal);
        /// <summary>
        /// Both values are VARIANTs, matching the object-typed TestProperty on IDAQReaderStatus, so
        /// their runtime type is whatever the reader stored.
        /// </summary>
        [DispId(21)] void TestPropertyStatusChanged(object prevVal, object newVal);
        [DispId(22)] void NotReadyStatusChanged(bool newVal);
        /// <summary>
        /// Gives a task id from DAQ_ProgressTaskIds and three separate ints, minVal, maxVal and
        /// actVal. The download progress methods, by contrast, give only value and maxVal.
        /// </summary>
        [DispId(23)] void ProgressTask(DAQ_ProgressTaskIds TaskID, string Description, int minVal, int maxVal, int actVal);
        /// <summary>
        /// value is passed by reference, so a sink can write to it, and the reader sees the changed
        /// bool after the call returns.
        /// </summary>
        [DispId(24)] void CanHandleNewPacketReceived(ref bool value);
    }

    /// <summary>
    /// ComEventInterface links this event interface to the source interface and to the provider
    /// class, so subscribing to one of these events goes through
    /// _IDAQBioReaderEvents_EventProvider. FHidden keeps the interface out of type library
    /// browsers.
    /// </summary>
    [ComEventInterface(typeof(_IDAQBioReaderEvents), typeof(_IDAQBioReaderEvents_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _IDAQBioReaderEvents_Event
    {
        /// <summary>
        /// Each event's delegate type should take the same parameters, in the same order, as the
        /// source method of the same name, because the reader's arguments are handed on to the
        /// handlers.
        /// </summary>
        event _IDAQBioReaderEvents_DownloadScriptProgressEventHandler DownloadScriptProgress;
        event _IDAQBioReaderEvents_StatusChangedEventHandler StatusChanged;
        event _IDAQBioReaderEvents_OnErrorEventHandler OnError;
        event _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler InstrumentWentOffline;
        event _IDAQBioReaderEvents_InstrumentWentOnlineEventHandler InstrumentWentOnline;
        event _IDAQBioReaderEvents_ReplyReceivedEventHandler ReplyReceived;
        event _IDAQBioReaderEvents_ReplyTimeoutEventHandler ReplyTimeout;
        event _IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler InstrumentErrorOccurred;
        event _IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler DownloadFirmwareProgress;
        event _IDAQBioReaderEvents_NewPacketReceivedEventHandler NewPacketReceived;
        event _IDAQBioReaderEvents_IdnChangedEventHandler IdnChanged;
        event _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler TestRunningStatusChanged;
        event _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler LidOpenStatusChanged;
        event _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler ChipPresentStatusChanged;
        event _IDAQBioReaderEvents_NoStartStatusChangedEventHandler NoStartStatusChanged;
        event _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler HeaterOnStatusChanged;
        event _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler RedLaserOnStatusChanged;
        event _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler BlueLedOnStatusChanged;
        event _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler CurrentScriptStepStatusChanged;
        event _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler NumErrorsStatusChanged;
        event _IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler TestPropertyStatusChanged;
        event _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler NotReadyStatusChanged;
        event _IDAQBioReaderEvents_ProgressTaskEventHandler ProgressTask;
        event _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler CanHandleNewPacketReceived;
    }

    /// <summary>
    /// ComVisible(false) keeps these delegates out of any type library exported from this assembly.
    /// Some parameter names differ from the source method, such as ErrNum against errNum, but only
    /// order and types matter for the call.
    /// </summary>
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_OnErrorEventHandler(int ErrNum, int level, string err);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_InstrumentWentOnlineEventHandler(string firmware, string productId, string serialNum, string clamShell, string company, string instName, bool downloadRequired);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_ReplyReceivedEventHandler(string reply);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_ReplyTimeoutEventHandler(string reply);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler(string desc, int errorCode, int errorLevel);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler(int value, int maxVal, string Description);
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_IdnChangedEventHandler(string firmware, string productId, string serialNum, string clamShell, string company, string instName);
    /// <summary>
    /// Both parameters are object, so a handler must test their runtime types before casting.
    /// </summary>
    [ComVisible(false)] public delegate void _IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler(object prevVal, object newVal);

    /// <summary>
    /// The provider's add_/remove_ methods become the accessors of the interface's events.
    /// </summary>
    internal sealed partial class _IDAQBioReaderEvents_EventProvider
    {
        /// <summary>
        /// Explicit implementation means these events are reachable only through a
        /// _IDAQBioReaderEvents_Event reference. Each accessor does nothing but forward the handler
        /// to the matching add_ or remove_ method.
        /// </summary>
        event _IDAQBioReaderEvents_DownloadScriptProgressEventHandler _IDAQBioReaderEvents_Event.DownloadScriptProgress { add { add_DownloadScriptProgress(value); } remove { remove_DownloadScriptProgress(value); } }
        event _IDAQBioReaderEvents_StatusChangedEventHandler _IDAQBioReaderEvents_Event.StatusChanged { add { add_StatusChanged(value); } remove { remove_StatusChanged(value); } }
        event _IDAQBioReaderEvents_OnErrorEventHandler _IDAQBioReaderEvents_Event.OnError { add { add_OnError(value); } remove { remove_OnError(value); } }
        event _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler _IDAQBioReaderEvents_Event.InstrumentWentOffline { add { add_InstrumentWentOffline(value); } remove { remove_InstrumentWentOffline(value); } }
        event _IDAQBioReaderEvents_InstrumentWentOnlineEventHandler _IDAQBioReaderEvents_Event.InstrumentWentOnline { add { add_InstrumentWentOnline(value); } remove { remove_InstrumentWentOnline(value); } }
        event _IDAQBioReaderEvents_ReplyReceivedEventHandler _IDAQBioReaderEvents_Event.ReplyReceived { add { add_ReplyReceived(value); } remove { remove_ReplyReceived(value); } }
        event _IDAQBioReaderEvents_ReplyTimeoutEventHandler _IDAQBioReaderEvents_Event.ReplyTimeout { add { add_ReplyTimeout(value); } remove { remove_ReplyTimeout(value); } }
        event _IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler _IDAQBioReaderEvents_Event.InstrumentErrorOccurred { add { add_InstrumentErrorOccurred(value); } remove { remove_InstrumentErrorOccurred(value); } }
        event _IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler _IDAQBioReaderEvents_Event.DownloadFirmwareProgress { add { add_DownloadFirmwareProgress(value); } remove { remove_DownloadFirmwareProgress(value); } }
        event _IDAQBioReaderEvents_NewPacketReceivedEventHandler _IDAQBioReaderEvents_Event.NewPacketReceived { add { add_NewPacketReceived(value); } remove { remove_NewPacketReceived(value); } }
        event _IDAQBioReaderEvents_IdnChangedEventHandler _IDAQBioReaderEvents_Event.IdnChanged { add { add_IdnChanged(value); } remove { remove_IdnChanged(value); } }
        event _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler _IDAQBioReaderEvents_Event.TestRunningStatusChanged { add { add_TestRunningStatusChanged(value); } remove { remove_TestRunningStatusChanged(value); } }
        event _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler _IDAQBioReaderEvents_Event.LidOpenStatusChanged { add { add_LidOpenStatusChanged(value); } remove { remove_LidOpenStatusChanged(value); } }
        event _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler _IDAQBioReaderEvents_Event.ChipPresentStatusChanged { add { add_ChipPresentStatusChanged(value); } remove { remove_ChipPresentStatusChanged(value); } }
        event _IDAQBioReaderEvents_NoStartStatusChangedEventHandler _IDAQBioReaderEvents_Event.NoStartStatusChanged { add { add_NoStartStatusChanged(value); } remove { remove_NoStartStatusChanged(value); } }
        event _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler _IDAQBioReaderEvents_Event.HeaterOnStatusChanged { add { add_HeaterOnStatusChanged(value); } remove { remove_HeaterOnStatusChanged(value); } }
        event _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler _IDAQBioReaderEvents_Event.RedLaserOnStatusChanged { add { add_RedLaserOnStatusChanged(value); } remove { remove_RedLaserOnStatusChanged(value); } }
        event _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler _IDAQBioReaderEvents_Event.BlueLedOnStatusChanged { add { add_BlueLedOnStatusChanged(value); } remove { remove_BlueLedOnStatusChanged(value); } }
        event _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler _IDAQBioReaderEvents_Event.CurrentScriptStepStatusChanged { add { add_CurrentScriptStepStatusChanged(value); } remove { remove_CurrentScriptStepStatusChanged(value); } }
        event _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler _IDAQBioReaderEvents_Event.NumErrorsStatusChanged { add { add_NumErrorsStatusChanged(value); } remove { remove_NumErrorsStatusChanged(value); } }
        event _IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler _IDAQBioReaderEvents_Event.TestPropertyStatusChanged { add { add_TestPropertyStatusChanged(value); } remove { remove_TestPropertyStatusChanged(value); } }
        event _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler _IDAQBioReaderEvents_Event.NotReadyStatusChanged { add { add_NotReadyStatusChanged(value); } remove { remove_NotReadyStatusChanged(value); } }
        event _IDAQBioReaderEvents_ProgressTaskEventHandler _IDAQBioReaderEvents_Event.ProgressTask { add { add_ProgressTask(value); } remove { remove_ProgressTask(value); } }
        /// <summary>
        /// This is the one event whose handler can answer the reader, through its ref argument. Its
        /// accessors forward exactly like the others.
        /// </summary>
        event _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler _IDAQBioReaderEvents_Event.CanHandleNewPacketReceived { add { add_CanHandleNewPacketReceived(value); } remove { remove_CanHandleNewPacketReceived(value); } }
    }
}
