/*
 * Defines the error levels that come with instrument errors, delegate types for the notify events,
 * the dispinterface the server calls on the client's sink, and the event interface clients
 * subscribe through. The server invokes the sink by DispId on _IDAQInstrumentControlNotify. Each
 * call ends in a handler whose delegate type matches the method of the same name, attached through
 * an event of _IDAQInstrumentControlNotify_Event. DispIds and parameter lists must agree with the
 * server's.
 */
namespace Interop.DataAcqServer
{   
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.CompilerServices;
	using System.Runtime.InteropServices.ComTypes;

	/// <summary>
	/// Type library GUID of the error-level enum passed in InstrumentErrorOccurred.
	/// </summary>
	[Guid("C7C1A11A-126B-4DC9-9C5A-8A3226AE5C0A")]
	public enum DAQ_ERRORLEVEL
	{
		/// <summary>
		/// The levels rise in severity, so comparisons such as level &gt;= ERRORLEVEL_WARNING
		/// depend on this order.
		/// </summary>
		ERRORLEVEL_NONE		        = 0x00000000,
		ERRORLEVEL_INFORMATION		= 0x00000001,
		ERRORLEVEL_WARNING		    = 0x00000002,
		/// <summary>
		/// InstrumentErrorOccurred passes errorLevel as an int, so a handler casts it, for example
		/// (DAQ_ERRORLEVEL)3 is ERRORLEVEL_CRITICAL. C# casts do not check range, so check a value
		/// against MAX_ERRORLEVELS before treating it as a level.
		/// </summary>
		ERRORLEVEL_CRITICAL		    = 0x00000003,
		/// <summary>
		/// The count of levels, 4, not a level itself.
		/// </summary>
		MAX_ERRORLEVELS			    = 0x00000004,
	}

    /// <summary>
    /// Supporting delegate types for the events of IDAQInstrumentControlNotify that
    /// Interop.DataAcqServer.NotifyDelegates.cs does not hold; like those, each takes hConn first,
    /// in the order of the sink helper's methods.
    /// </summary>
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_StatusChangedEventHandler(int hConn, Interop.BioReader.IDAQReaderStatus pStatus);
    /// <summary>
    /// Each delegate's parameters match the same-named method of _IDAQInstrumentControlNotify one
    /// to one, so a handler gets exactly the arguments the server passed.
    /// </summary>
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_OnErrorEventHandler(int hConn, int number, int level, string description);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_ReplyReceivedEventHandler(int hConn, string reply);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler(int hConn, string reply);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler(int hConn, string desc, int errorCode, int errorLevel);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler(int hConn, string packet);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler(int hConn, int value, int max, string description);
    /// <summary>
    /// Unlike the callback interface, this delegate has no optional parameters, so every handler
    /// receives all six values.
    /// </summary>
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler(int hConn, string strPrompt, int nButtons, string strTitle, string strHelpFile, int lContext);
    [ComVisible(false)] public delegate void _IDAQInstrumentControlNotify_ClamShellChangedEventHandler(int hConn, string prevClamShell, string currClamShell);

    /// <summary>
    /// The same GUID as the bytes in Init; changing one without the other breaks
    /// FindConnectionPoint.
    /// </summary>
    [ComImport, Guid("1E5DA4B3-B398-11D6-8AE7-0050DA2EBF46")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    public interface _IDAQInstrumentControlNotify
    {
        /// <summary>
        /// The server calls a dispinterface by DispId, not by member position. The numbers 1 to 15
        /// must therefore match the server's, and renumbering one breaks that callback.
        /// </summary>
        [DispId(1)] void DownloadScriptProgress(int hConn, int value, int max);
        [DispId(2)] void StatusChanged(int hConn, Interop.BioReader.IDAQReaderStatus pStatus);
        [DispId(3)] void OnError(int hConn, int number, int level, string description);
        [DispId(4)] void InstrumentWentOffline(int hConn);
        [DispId(5)] void InstrumentWentOnline(int hConn, string fw, string productId, string serialNum, string clamShell, string company, string instName, bool downloadedFirmware);
        [DispId(6)] void ReplyReceived(int hConn, string reply);
        [DispId(7)] void ReplyTimeout(int hConn, string reply);
        [DispId(8)] void InstrumentErrorOccurred(int hConn, string desc, int errorCode, int errorLevel);
        [DispId(9)] void NewPacketReceived(int hConn, string packet);
        [DispId(10)] void DownloadFirmwareProgress(int hConn, int value, int max, string description);
        [DispId(11)] void UserInteractionRequired(int hConn, string strPrompt, int nButtons, string strTitle, string strHelpFile, int lContext);
        [DispId(12)] void RunStateChanged(int hConn, DAQS_RUN_STATE previousState, DAQS_RUN_STATE currentState);
        [DispId(13)] void AcquireStateChanged(int hConn, DAQ_ACQUIRE_STATE previousState, DAQ_ACQUIRE_STATE currentState);
        /// <summary>
        /// clientPID is passed by reference, so the value the sink writes is what the server
        /// receives.
        /// </summary>
        [DispId(14)] void QueryClientPID(ref int clientPID);
        [DispId(15)] void ClamShellChanged(int hConn, string prevClamShell, string currClamShell);
    }

    /// <summary>
    /// The events of the coclass (VB WithEvents/Handles and AddHandler bind to them); the provider
    /// class implements this interface for COM.
    /// </summary>
    [ComEventInterface(typeof(_IDAQInstrumentControlNotify), typeof(_IDAQInstrumentControlNotify_EventProvider)), TypeLibType(TypeLibTypeFlags.FHidden)]
    public interface _IDAQInstrumentControlNotify_Event
    {
        /// <summary>
        /// There is one event for each method of _IDAQInstrumentControlNotify, named the same.
        /// InstrumentControlClass satisfies this interface by storing each handler in the advised
        /// sink.
        /// </summary>
        event _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler DownloadScriptProgress;
        event _IDAQInstrumentControlNotify_StatusChangedEventHandler StatusChanged;
        event _IDAQInstrumentControlNotify_OnErrorEventHandler OnError;
        event _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler InstrumentWentOffline;
        event _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler InstrumentWentOnline;
        event _IDAQInstrumentControlNotify_ReplyReceivedEventHandler ReplyReceived;
        event _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler ReplyTimeout;
        event _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler InstrumentErrorOccurred;
        event _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler NewPacketReceived;
        event _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler DownloadFirmwareProgress;
        event _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler UserInteractionRequired;
        event _IDAQInstrumentControlNotify_RunStateChangedEventHandler RunStateChanged;
        event _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler AcquireStateChanged;
        event _IDAQInstrumentControlNotify_QueryClientPIDEventHandler QueryClientPID;
        event _IDAQInstrumentControlNotify_ClamShellChangedEventHandler ClamShellChanged;
    }
}
