namespace Interop.DataAcqServer
{
	using System;
	using System.Runtime.InteropServices;
	using System.Runtime.Versioning;
	
 	/// <summary>
 	/// Type library GUID of the server's run-state enum; values must stay in step with the server.
 	/// </summary>
 	[Guid("86BAD4B1-B3A6-11D6-8AE7-0050DA2EBF46")]
	public enum DAQS_RUN_STATE
	{
        /// <summary>Server or instrument not initialized / instrument offline</summary>
        DAQS_OFFLINE		        = 0x00000000,
		/// <summary>Server loading instrument device driver / instrument warming up</summary>
		DAQS_INITIALIZING			= 0x00000001,
		/// <summary>Device driver loading data acquisition instrument firmware</summary>
		DAQS_DOWNLOADING_FIRMWARE	= 0x00000002,
		/// <summary>Data acquisition instrument ready to run script</summary>
		DAQS_ONLINE		            = 0x00000003,
		/// <summary>Data acquisition instrument lid is open</summary>
		DAQS_LID_OPEN               = 0x00000004,
		/// <summary>Data acquisition instrument lid is closed</summary>
		DAQS_LID_CLOSED		        = 0x00000005,
		/// <summary>Data acquisition instrument has detected the insertion or removal of an LabChip device</summary>
		DAQS_CHIP_DETECTED		    = 0x00000006,
		/// <summary>Device driver loading script file to data acquisition instrument</summary>
		DAQS_DOWNLOADING_SCRIPT		= 0x00000007,
		/// <summary>Data acquisition instrument executing experiment script</summary>
		DAQS_RUNNING		        = 0x00000008,
		/// <summary>
		/// This value and DAQS_ABORTED keep their numbers; inserting a member would shift the later
		/// ones and break what the server sends.
		/// </summary>
		DAQS_UNDEFINED		        = 0x00000009,
		DAQS_ABORTED		        = 0x0000000a,
		/// <summary>Data acquisition instrument completed data acquisition</summary>
		DAQS_COMPLETED		        = 0x0000000b,
		/// <summary>The client analyses the acquired data</summary>
		DAQS_RUN_ANALYZING		    = 0x0000000c,
		/// <summary>A stop has been asked for and the instrument is ending the run</summary>
		DAQS_RUN_STOPPING		    = 0x0000000d,
		/// <summary>Demo (simulation) connection that is not online</summary>
		DAQS_RUN_OFFLINE_DEMO	    = 0x0000000e,
		/// <summary>The run waits for the start command</summary>
		DAQS_RUN_WAIT_START_CMD	    = 0x0000000f,
		/// <summary>The connection could not be initialized</summary>
		STATE_INIT_FAILED		    = 0x00000010,
		/// <summary>
		/// The count of run states, 17, one past STATE_INIT_FAILED; it is not a state the server
		/// reports.
		/// </summary>
		DAQS_RUN_STATE_MAX	        = 0x00000011,
	}
}
