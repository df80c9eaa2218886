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
		ERRORLEVEL_CRITICAL		    = 0x00000003,
		/// <summary>
		/// The count of levels, 4, not a level itself.
		/// </summary>
		MAX_ERRORLEVELS			    = 0x00000004,
	}

    /// <summary>
    /// Each delegate signature must match the matching dispinterface method on the server, because
    /// the sink forwards the arguments unchanged.
    /// </summary>
    internal delegate void _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler(System.Int32 current, System.Int32 total); 
    internal delegate void _IDAQInstrumentControlNotify_StatusChangedEventHandler(); 
    internal delegate void _IDAQInstrumentControlNotify_OnErrorEventHandler(System.Int32 errorCode, System.String errorText); 
    internal delegate void _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler(); 
    internal delegate void _IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler(); 
    internal delegate void _IDAQInstrumentControlNotify_ReplyReceivedEventHandler(System.Int32 id, System.Int32 code, System.Int32 value); 
    internal delegate void _IDAQInstrumentControlNotify_ReplyTimeoutEventHandler(System.Int32 id, System.Int32 code); 
    /// <summary>
    /// Carries an error level and five text fields that the server may fill in part; handlers
    /// should allow empty or null strings.
    /// </summary>
    internal delegate void _IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler(System.Int32 errorCode, Interop.DataAcqServer.DAQ_ERRORLEVEL errorLevel, System.String text1, System.String text2, System.String text3, System.String text4, System.String text5); 
    internal delegate void _IDAQInstrumentControlNotify_NewPacketReceivedEventHandler(); 
    internal delegate void _IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler(System.Int32 current, System.Int32 total); 
    internal delegate void _IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler(System.Int32 interaction); 
    internal delegate void _IDAQInstrumentControlNotify_RunStateChangedEventHandler(Interop.DataAcqServer.DAQS_RUN_STATE runState); 
    internal delegate void _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler(Interop.DataAcqServer.DAQ_ACQUIRE_STATE acquireState); 
    internal delegate void _IDAQInstrumentControlNotify_QueryClientPIDEventHandler(System.Int32 processId); 
    internal delegate void _IDAQInstrumentControlNotify_ClamShellChangedEventHandler(System.Int32 state); 
    /// <summary>
    /// The same GUID as the bytes in Init; changing one without the other breaks
    /// FindConnectionPoint.
    /// </summary>
    [Guid("1E5DA4B3-98B3-11D6-8AE7-0050DA2EBF46")]
    [InterfaceType(ComInterfaceType.InterfaceIsIDispatch)]
    [TypeLibType(TypeLibTypeFlags.FDispatchable)]
    internal interface _IDAQInstrumentControlNotify
    {
	}

	// Helper class containing Add and Remove event methods for DAQInstrumentControlNotify
	
	internal interface _IDAQInstrumentControlNotify_Event
	{
		/// <summary>
		/// Each event has an add_ and remove_ pair, the shape C# event accessors take; the provider
		/// class implements this interface.
		/// </summary>
		void add_DownloadScriptProgress(_IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler 
		    handler);
		void remove_DownloadScriptProgress(_IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler 
		    handler);
		void add_StatusChanged(_IDAQInstrumentControlNotify_StatusChangedEventHandler 
		    handler);
		void remove_StatusChanged(_IDAQInstrumentControlNotify_StatusChangedEventHandler 
		    handler);
		void add_OnError(_IDAQInstrumentControlNotify_OnErrorEventHandler 
		    handler);
		void remove_OnError(_IDAQInstrumentControlNotify_OnErrorEventHandler 
		    handler);
		void add_InstrumentWentOffline(_IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler 
		    handler);
		void remove_InstrumentWentOffline(_IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler 
		    handler);
		void add_InstrumentWentOnline(_IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler 
		    handler);
		void remove_InstrumentWentOnline(_IDAQInstrumentControlNotify_InstrumentWentOnlineEventHandler 
		    handler);
		void add_ReplyReceived(_IDAQInstrumentControlNotify_ReplyReceivedEventHandler 
		    handler);
		void remove_ReplyReceived(_IDAQInstrumentControlNotify_ReplyReceivedEventHandler 
		    handler);
		void add_ReplyTimeout(_IDAQInstrumentControlNotify_ReplyTimeoutEventHandler 
		    handler);
		void remove_ReplyTimeout(_IDAQInstrumentControlNotify_ReplyTimeoutEventHandler 
		    handler);
		void add_InstrumentErrorOccurred(_IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler 
		    handler);
		void remove_InstrumentErrorOccurred(_IDAQInstrumentControlNotify_InstrumentErrorOccurredEventHandler 
		    handler);
		void add_NewPacketReceived(_IDAQInstrumentControlNotify_NewPacketReceivedEventHandler 
		    handler);
		void remove_NewPacketReceived(_IDAQInstrumentControlNotify_NewPacketReceivedEventHandler 
		    handler);
		void add_DownloadFirmwareProgress(_IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler 
		    handler);
		void remove_DownloadFirmwareProgress(_IDAQInstrumentControlNotify_DownloadFirmwareProgressEventHandler 
		    handler);
		void add_UserInteractionRequired(_IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler 
		    handler);
		void remove_UserInteractionRequired(_IDAQInstrumentControlNotify_UserInteractionRequiredEventHandler 
		    handler);
		void add_RunStateChanged(_IDAQInstrumentControlNotify_RunStateChangedEventHandler 
		    handler);
		void remove_RunStateChanged(_IDAQInstrumentControlNotify_RunStateChangedEventHandler 
		    handler);
		void add_AcquireStateChanged(_IDAQInstrumentControlNotify_AcquireStateChangedEventHandler 
		    handler);
		void remove_AcquireStateChanged(_IDAQInstrumentControlNotify_AcquireStateChangedEventHandler 
		    handler);
		void add_QueryClientPID(_IDAQInstrumentControlNotify_QueryClientPIDEventHandler 
		    handler);
		void remove_QueryClientPID(_IDAQInstrumentControlNotify_QueryClientPIDEventHandler 
		    handler);
		void add_ClamShellChanged(_IDAQInstrumentControlNotify_ClamShellChangedEventHandler 
		    handler);
		void remove_ClamShellChanged(_IDAQInstrumentControlNotify_ClamShellChangedEventHandler 
		    handler);
    }
}
