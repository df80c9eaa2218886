namespace Interop.BioReader;

using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

// OBJECTS
/// <summary>
/// DAQBioReader Class
/// </summary>
[ComSourceInterfaces ("Interop.BioReader._IDAQBioReaderEvents\0\0")]
[Guid ("42058064-CC17-11D6-8AEF-00010236D807")]
[TypeLibType (TypeLibTypeFlags.FCanCreate)]
[ClassInterface (ClassInterfaceType.None)]
[ComImport]
public class DAQBioReaderClass : IDAQBioReader, DAQBioReader, _IDAQBioReaderEvents_Event, IDAQReaderData, IDAQReplayPackets, IDAQReaderMonitor {
	/// <summary>
	/// DispIds are how late-bound IDispatch callers find each member, so renumbering one breaks
	/// those callers even when the name is unchanged.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (100)]
	public virtual extern void DownloadFirmware (
			[In, MarshalAs (UnmanagedType.BStr)] string firmwareFile);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (101)]
	public virtual extern bool DownloadScript (
			[In, MarshalAs (UnmanagedType.Struct)] ref object script);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (106)]
	[return: MarshalAs (UnmanagedType.Interface)]
	public virtual extern  IDAQReaderStatus GetStatus();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (107)]
	public virtual extern void GoOffline();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (108)]
	public virtual extern bool IsOnline();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (110)]
	public virtual extern void PrepareExit();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (111)]
	public virtual extern void ResetBuffers();

	/// <summary>
	/// FHidden only hides the member from type-library browsers; it can still be called.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[TypeLibFunc (TypeLibFuncFlags.FHidden)]
	[DispId (112)]
	public virtual extern bool ReSync (
			[In] int timeoutMsec);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (113)]
	public virtual extern bool SendCommand (
			[In, MarshalAs (UnmanagedType.BStr)] string command);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (115)]
	public virtual extern void StartCU (
			[In] int cu);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (116)]
	public virtual extern void StartRun();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (117)]
	public virtual extern void StopCU (
			[In] int cu);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (118)]
	public virtual extern void StopCU_All();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (119)]
	public virtual extern void StopRun();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (120)]
	public virtual extern void TryGoingOnline (
			[In] int port,
			[In] bool softMode);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (121)]
	public virtual extern void SetSimulationMode (
			[In, MarshalAs (UnmanagedType.BStr)] string simulationFile);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (122)]
	public virtual extern void SetCommParams (
			[In] short commPort,
			[In] int baudRate,
			[In] bool cts,
			[In] short dataBits,
			[In] bool dsr,
			[In] bool dtr,
			[In] DAQ_SerialFlowControl flowControl,
			[In] DAQ_SerialParity parity,
			[In] bool rts,
			[In] DAQ_SerialStopBits stopBits);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (123)]
	public virtual extern void NextStep();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (124)]
	public virtual extern void PingStatus();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (125)]
	public virtual extern void ResetErrors();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (126)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string GetClamshell();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (128)]
	public virtual extern bool PinTestDetect (
			[In] int pin,
			[In] float voltage,
			[In] float currentThreshold);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (129)]
	public virtual extern void MonitorChannels();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (130)]
	public virtual extern void SetMolecularRun (
			[In] bool molecular);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (131)]
	public virtual extern void PauseScript();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (132)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string SendSyncCommand (
			[In, MarshalAs (UnmanagedType.BStr)] string command,
			[In] int lngTimeoutMS = 1000);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (133)]
	public virtual extern void SetHeatTemp (
			float fltHeatTemp);

	/// <summary>
	/// The getter and the setter share DispId 134 because they are the two accessors of one
	/// ConfigureMonitorChannels property.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[SpecialName]
	[DispId (134)]
	public virtual extern Array get_ConfigureMonitorChannels();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[SpecialName]
	[DispId (134)]
	public virtual extern void set_ConfigureMonitorChannels (
			[In] ref Array channels);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (135)]
	public virtual extern void ResetConfigureMonitorChannels();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (136)]
	public virtual extern DAQ_FwInitState GetFwInitState();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (137)]
	public virtual extern void ParkMotors();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (138)]
	public virtual extern void SetInstrumentOptionString (
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewOption);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (139)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string GetInstrumentOptionString();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (140)]
	public virtual extern void SetInstrumentMnfgString (
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewValue);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (141)]
	public virtual extern void GetBoardID (
			[In] DAQ_BordIds BoardID, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrType, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrRevision, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrSerialNo, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrMfg);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (142)]
	public virtual extern void SetInstrumentID (
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewValue);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (143)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string GetInstrumentID();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (144)]
	public virtual extern void SetInstrumentSerNum (
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewSerialNumber);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (145)]
	public virtual extern void SetBoardID (
			[In] DAQ_BordIds BoardID, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrType, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrRevision, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrSerialNo, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrMfg);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (146)]
	public virtual extern void GetIdn (
			[MarshalAs (UnmanagedType.BStr)] out string firmware, 
			[MarshalAs (UnmanagedType.BStr)] out string productId, 
			[MarshalAs (UnmanagedType.BStr)] out string serialNo, 
			[MarshalAs (UnmanagedType.BStr)] out string clamShell, 
			[MarshalAs (UnmanagedType.BStr)] out string company, 
			[MarshalAs (UnmanagedType.BStr)] out string instName);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (147)]
	public virtual extern DAQ_FirmwareType GetFirmwareType();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (148)]
	public virtual extern int GetScriptChecksum();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (149)]
	public virtual extern void CuSetDataRate (
			[In] DAQ_CU_IDs enuCUID, 
			[In] float fltNewRate);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (150)]
	public virtual extern float CuGetDataRate (
			[In] DAQ_CU_IDs enuCUID);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (151)]
	public virtual extern void RunMcPlus();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (152)]
	public virtual extern void RunMcCell();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (153)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string GetInstrumentType();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (154)]
	public virtual extern void SetInstrumentType (
			[In, MarshalAs (UnmanagedType.BStr)] string pVal);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (155)]
	public virtual extern void AnalyzePacket (
			[In, MarshalAs (UnmanagedType.BStr)] string PacketFileName, 
			[In, MarshalAs (UnmanagedType.BStr)] string ResultsFileName);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (156)]
	public virtual extern void TriggerEvents();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (157)]
	public virtual extern void StartPacketLogging (
			[In, MarshalAs (UnmanagedType.BStr)] string LogFilePath);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (158)]
	public virtual extern void StopPacketLogging();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[DispId (161)]
	public virtual extern void SendInitialize();

	/// <summary>
	/// Members without a DispId belong to the non-dispatch interfaces (data, replay, monitor). They
	/// are reached only through those interfaces' vtables.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetRawData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetPressureData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetTemperatureData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetElectricalData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void StartPacketFile (
			[In, MarshalAs (UnmanagedType.BStr)] string fileName);

	/// <summary>
	/// The sbyte return is a one-byte signed value passed straight back from the component.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern sbyte ReplayPacketFile (
			[In] int bufSize);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void ReplayRawData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void ReplayPressureData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void ReplayTemperatureData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void ReplayElectricalData (
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void EndPacketFile();

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void SetLidOpen (
			[In] bool val);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void SetChipDetect (
			[In] bool val);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void SetSimulationSpeed (
			[In] DAQ_ReaderSimulationSpeed val);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern float PinTest (
			[In] int pin,
			[In] float voltage);

	/// <summary>
	/// This member is hidden from type-library browsers in the same way as ReSync.
	/// </summary>
	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[TypeLibFunc (TypeLibFuncFlags.FHidden)]
	public virtual extern void ResumeStatusCheck (
			[In] bool resume);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual extern  string SendTerminalCommand (
			[In, MarshalAs (UnmanagedType.BStr)] string cmd);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void IgnoreInstrumentErrors (
			[In] bool ignore);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetRawDataSnapshot (
			out float red, 
			out float blue, 
			out int scriptStep);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetPressureSnapshot (
			out float pressure, 
			out float vert, 
			out float horz, 
			out float debug);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetTemperatureSnapshot (
			out float @internal, 
			out float external);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetElectricalSnapshot (
			out Array data);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern void GetRxTraffic (
			out float SmoothedBps, 
			out float PeakMinBps, 
			out float PeakMaxBps);

	[MethodImplAttribute (MethodImplOptions.InternalCall)]
	public virtual extern bool GetChipDetect();
}

// ENUMS
[Guid ("4EE88084-7CB9-49D3-90E7-652B87061F8A")]
public enum DAQ_BordIds {
	DAQ_MMABoardID,
	DAQ_MHVBoardID,
	DAQ_MOPBoardID,
	DAQ_MPCBoardID,
	/// <summary>
	/// This value is 4, the number of boards, and serves as a count or range check rather than a
	/// real board.
	/// </summary>
	DAQ_BoardID_MAX
}

[Guid ("F362B0ED-538E-40DA-AEE3-A24701A72B2B")]
public enum DAQ_CU_IDs {
	/// <summary>
	/// The explicit 1 makes the values REPLY=1, STATUS=2, TEMP=3, RAW_DATA=4, PRESSURE=5 and
	/// ELECTRICAL=6, with MAX=7.
	/// </summary>
	DAQ_REPLY_CU = 1,
	DAQ_STATUS_CU,
	DAQ_TEMP_CU,
	DAQ_RAW_DATA_CU,
	DAQ_PRESSURE_CU,
	DAQ_ELECTRICAL_CU,
	/// <summary>
	/// This value is a sentinel (7), not a channel usable with CuSetDataRate or CuGetDataRate.
	/// </summary>
	DAQ_CU_MAX
}

[Guid ("4429D9F3-FF56-4812-AF25-4C6AFB38FE67")]
public enum DAQ_FirmwareType {
	DAQ_FirmwareTypeMolecular,
	DAQ_FirmwareTypeCells,
	/// <summary>
	/// This value is a count sentinel (2) rather than a firmware kind.
	/// </summary>
	DAQ_FirmwareType_MAX
}

[Guid ("2FCBB0A8-ECC9-46B0-BFA6-BCC8B8AC4AED")]
public enum DAQ_FwInitState {
	/// <summary>
	/// This member is 0, so an unset or default value reads as unknown rather than as a start type.
	/// </summary>
	DAQ_UnknownFwInitState,
	DAQ_ColdStart,
	DAQ_WarmStart,
	DAQ_FW_Restart,
	DAQ_FwInitState_MAX
}

[Guid ("CAE99293-2678-4DA0-A4E9-591ABD982CAD")]
public enum DAQ_ProgressTaskIds {
	DAQ_PTID_SCRIPT_DOWNLOAD,
	DAQ_PTID_FIRMWARE_DOWNLOAD,
	DAQ_PTID_SCRIPT_EXECUTION,
	DAQ_PTID_MAX
}

[Guid ("9D1642F3-8C9A-470C-B1C8-BDDDF302F673")]
public enum DAQ_ReaderSimulationSpeed {
	/// <summary>
	/// The values run Slow=1, Normal=2 and Fast=3, so 0 is not a valid speed.
	/// </summary>
	DAQ_Simulation_Slow = 1,
	DAQ_Simulation_Normal,
	DAQ_Simulation_Fast
}

[Guid ("D8499430-BF6D-11D6-8AED-0050DA2EBF46")]
public enum DAQ_SerialFlowControl {
	/// <summary>
	/// These values are indexes understood by the component, and MAX (3) marks the end of the
	/// range.
	/// </summary>
	DAQ_SerialFlowControl_None,
	DAQ_SerialFlowControl_Hardware,
	DAQ_SerialFlowControl_Software,
	DAQ_SerialFlowControl_MAX
}

[Guid ("D8499431-BF6D-11D6-8AED-0050DA2EBF46")]
public enum DAQ_SerialParity {
	/// <summary>
	/// The values run None=0, Even=1, Odd=2, Mark=3 and Space=4, with MAX=5 as the sentinel.
	/// </summary>
	DAQ_SerialParity_None,
	DAQ_SerialParity_Even,
	DAQ_SerialParity_Odd,
	DAQ_SerialParity_Mark,
	DAQ_SerialParity_Space,
	DAQ_SerialParity_MAX
}

[Guid ("D8499432-BF6D-11D6-8AED-0050DA2EBF46")]
public enum DAQ_SerialStopBits {
	/// <summary>
	/// The values are indexes, not bit counts. One stop bit is 0, 1.5 stop bits is 1 and 2 stop
	/// bits is 2.
	/// </summary>
	DAQ_SerialStopBits_1,
	/// <summary>
	/// The name means 1.5 stop bits, and its numeric value is 1.
	/// </summary>
	DAQ_SerialStopBits_15,
	DAQ_SerialStopBits_2,
	/// <summary>
	/// This value is a sentinel (3) and is not a stop-bit setting.
	/// </summary>
	DAQ_SerialStopBits_MAX
}
