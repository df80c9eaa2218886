/*
 * Puts a typed .NET face, the IDAQBioReader family of interfaces and their events, on an object
 * created at run time from the "BioReader.DAQBioReader" ProgId. Each method passes its arguments
 * to the same-named member of that dynamic object and casts any result, so all argument checking
 * and all errors come from the component at call time, not from this class. Events flow the other
 * way: the constructor advises one sink on the object's connection point for _IDAQBioReaderEvents,
 * and each event accessor only edits a delegate field on that sink. The enums give the typed
 * values these methods pass, and all of them except the simulation speeds end in a MAX member.
 */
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
public class DAQBioReaderClass : IDAQBioReader, DAQBioReader, _IDAQBioReaderEvents_Event, IDAQReaderData, IDAQReplayPackets, IDAQReaderMonitor {
	/// <summary>
	/// The reader stand-in, created by its ProgId (there is no COM here). Every member below
	/// forwards to it; its events come back through one sink advised on its connection point,
	/// and each event of this class adds its handler to that sink.
	/// </summary>
	private readonly dynamic m_reader;
	private readonly _IDAQBioReaderEvents_SinkHelper m_sink = new _IDAQBioReaderEvents_SinkHelper();

	/// <summary>
	/// The constructor runs its setup in a fixed order: create the object, find its connection
	/// point, then advise the sink. If any step throws, construction fails and no partly wired
	/// instance reaches the caller.
	/// </summary>
	public DAQBioReaderClass() {
		// The ProgId is resolved only at run time, so an unregistered component shows up here as
		// an exception rather than at compile or load time. Because the result is typed dynamic,
		// every later member call on it is also bound at run time.
		m_reader = Microsoft.VisualBasic.Interaction.CreateObject("BioReader.DAQBioReader", "");
		// The IID comes from the Guid attribute of the events interface, so it must match the
		// outgoing interface that the object exposes, or FindConnectionPoint fails. The cast on
		// the next line throws InvalidCastException if the object is not a connection point
		// container.
		Guid iid = typeof(_IDAQBioReaderEvents).GUID;
		((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)m_reader).FindConnectionPoint(ref iid, out System.Runtime.InteropServices.ComTypes.IConnectionPoint cp);
		// Advise writes the connection cookie straight into the sink's m_dwCookie field, which is
		// the value an Unadvise of this connection would need. The sink is advised before any
		// handler can be attached.
		cp.Advise(m_sink, out m_sink.m_dwCookie);
	}

	/// <summary>
	/// Each accessor only combines or removes a delegate on its own sink field. Several handlers
	/// can therefore subscribe, and they run in subscription order whenever the sink invokes that
	/// field. Removing a handler that was never added leaves the field unchanged.
	/// </summary>
	public virtual event _IDAQBioReaderEvents_DownloadScriptProgressEventHandler DownloadScriptProgress { add { m_sink.m_DownloadScriptProgressDelegate += value; } remove { m_sink.m_DownloadScriptProgressDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_StatusChangedEventHandler StatusChanged { add { m_sink.m_StatusChangedDelegate += value; } remove { m_sink.m_StatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_OnErrorEventHandler OnError { add { m_sink.m_OnErrorDelegate += value; } remove { m_sink.m_OnErrorDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler InstrumentWentOffline { add { m_sink.m_InstrumentWentOfflineDelegate += value; } remove { m_sink.m_InstrumentWentOfflineDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_InstrumentWentOnlineEventHandler InstrumentWentOnline { add { m_sink.m_InstrumentWentOnlineDelegate += value; } remove { m_sink.m_InstrumentWentOnlineDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_ReplyReceivedEventHandler ReplyReceived { add { m_sink.m_ReplyReceivedDelegate += value; } remove { m_sink.m_ReplyReceivedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_ReplyTimeoutEventHandler ReplyTimeout { add { m_sink.m_ReplyTimeoutDelegate += value; } remove { m_sink.m_ReplyTimeoutDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler InstrumentErrorOccurred { add { m_sink.m_InstrumentErrorOccurredDelegate += value; } remove { m_sink.m_InstrumentErrorOccurredDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler DownloadFirmwareProgress { add { m_sink.m_DownloadFirmwareProgressDelegate += value; } remove { m_sink.m_DownloadFirmwareProgressDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_NewPacketReceivedEventHandler NewPacketReceived { add { m_sink.m_NewPacketReceivedDelegate += value; } remove { m_sink.m_NewPacketReceivedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_IdnChangedEventHandler IdnChanged { add { m_sink.m_IdnChangedDelegate += value; } remove { m_sink.m_IdnChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler TestRunningStatusChanged { add { m_sink.m_TestRunningStatusChangedDelegate += value; } remove { m_sink.m_TestRunningStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler LidOpenStatusChanged { add { m_sink.m_LidOpenStatusChangedDelegate += value; } remove { m_sink.m_LidOpenStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler ChipPresentStatusChanged { add { m_sink.m_ChipPresentStatusChangedDelegate += value; } remove { m_sink.m_ChipPresentStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_NoStartStatusChangedEventHandler NoStartStatusChanged { add { m_sink.m_NoStartStatusChangedDelegate += value; } remove { m_sink.m_NoStartStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler HeaterOnStatusChanged { add { m_sink.m_HeaterOnStatusChangedDelegate += value; } remove { m_sink.m_HeaterOnStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler RedLaserOnStatusChanged { add { m_sink.m_RedLaserOnStatusChangedDelegate += value; } remove { m_sink.m_RedLaserOnStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler BlueLedOnStatusChanged { add { m_sink.m_BlueLedOnStatusChangedDelegate += value; } remove { m_sink.m_BlueLedOnStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler CurrentScriptStepStatusChanged { add { m_sink.m_CurrentScriptStepStatusChangedDelegate += value; } remove { m_sink.m_CurrentScriptStepStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler NumErrorsStatusChanged { add { m_sink.m_NumErrorsStatusChangedDelegate += value; } remove { m_sink.m_NumErrorsStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler TestPropertyStatusChanged { add { m_sink.m_TestPropertyStatusChangedDelegate += value; } remove { m_sink.m_TestPropertyStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler NotReadyStatusChanged { add { m_sink.m_NotReadyStatusChangedDelegate += value; } remove { m_sink.m_NotReadyStatusChangedDelegate -= value; } }
	public virtual event _IDAQBioReaderEvents_ProgressTaskEventHandler ProgressTask { add { m_sink.m_ProgressTaskDelegate += value; } remove { m_sink.m_ProgressTaskDelegate -= value; } }
	/// <summary>
	/// This event has its own sink field, separate from NewPacketReceived, so a subscription to one
	/// of them does not subscribe to the other.
	/// </summary>
	public virtual event _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler CanHandleNewPacketReceived { add { m_sink.m_CanHandleNewPacketReceivedDelegate += value; } remove { m_sink.m_CanHandleNewPacketReceivedDelegate -= value; } }

	/// <summary>
	/// DispIds are how late-bound IDispatch callers find each member, so renumbering one breaks
	/// those callers even when the name is unchanged.
	/// </summary>
	[DispId (100)]
	public virtual void DownloadFirmware(
			[In, MarshalAs (UnmanagedType.BStr)] string firmwareFile) { m_reader.DownloadFirmware(firmwareFile); }

	/// <summary>
	/// The script travels by reference as a VARIANT, so the component may replace the object, and
	/// the caller's variable then holds the new value. The bool cast on the result is checked only
	/// at run time and throws if the component returns another type.
	/// </summary>
	[DispId (101)]
	public virtual bool DownloadScript(
			[In, MarshalAs (UnmanagedType.Struct)] ref object script) { return (bool)m_reader.DownloadScript(ref script); }

	/// <summary>
	/// The status comes back untyped and is cast to IDAQReaderStatus; the cast throws if the
	/// returned object does not implement that interface.
	/// </summary>
	[DispId (106)]
	[return: MarshalAs (UnmanagedType.Interface)]
	public virtual IDAQReaderStatus GetStatus() { return (IDAQReaderStatus)m_reader.GetStatus(); }

	[DispId (107)]
	public virtual void GoOffline() { m_reader.GoOffline(); }

	[DispId (108)]
	public virtual bool IsOnline() { return (bool)m_reader.IsOnline(); }

	[DispId (110)]
	public virtual void PrepareExit() { m_reader.PrepareExit(); }

	[DispId (111)]
	public virtual void ResetBuffers() { m_reader.ResetBuffers(); }

	/// <summary>
	/// FHidden only hides the member from type-library browsers; it can still be called.
	/// </summary>
	[TypeLibFunc (TypeLibFuncFlags.FHidden)]
	[DispId (112)]
	public virtual bool ReSync(
			[In] int timeoutMsec) { return (bool)m_reader.ReSync(timeoutMsec); }

	/// <summary>
	/// SendCommand reports only a bool, SendSyncCommand returns a reply string and takes a timeout,
	/// and SendTerminalCommand returns a string with no timeout argument.
	/// </summary>
	[DispId (113)]
	public virtual bool SendCommand(
			[In, MarshalAs (UnmanagedType.BStr)] string command) { return (bool)m_reader.SendCommand(command); }

	/// <summary>
	/// StartCU and StopCU take a plain int, whereas CuSetDataRate and CuGetDataRate take
	/// DAQ_CU_IDs, so nothing here checks that the number given is one of that enum's values.
	/// </summary>
	[DispId (115)]
	public virtual void StartCU(
			[In] int cu) { m_reader.StartCU(cu); }

	[DispId (116)]
	public virtual void StartRun() { m_reader.StartRun(); }

	[DispId (117)]
	public virtual void StopCU(
			[In] int cu) { m_reader.StopCU(cu); }

	[DispId (118)]
	public virtual void StopCU_All() { m_reader.StopCU_All(); }

	[DispId (119)]
	public virtual void StopRun() { m_reader.StopRun(); }

	/// <summary>
	/// This method returns nothing, so the call itself does not report whether going online
	/// succeeded. port and softMode are passed through unchanged.
	/// </summary>
	[DispId (120)]
	public virtual void TryGoingOnline(
			[In] int port,
			[In] bool softMode) { m_reader.TryGoingOnline(port, softMode); }

	/// <summary>
	/// The path is forwarded as given; any check that the file exists is left to the component.
	/// </summary>
	[DispId (121)]
	public virtual void SetSimulationMode(
			[In, MarshalAs (UnmanagedType.BStr)] string simulationFile) { m_reader.SetSimulationMode(simulationFile); }

	/// <summary>
	/// The ten settings are forwarded by position in exactly this order. Swapping two arguments of
	/// the same type, such as cts and dsr, would therefore compile without complaint and send the
	/// wrong values.
	/// </summary>
	[DispId (122)]
	public virtual void SetCommParams(
			[In] short commPort,
			[In] int baudRate,
			[In] bool cts,
			[In] short dataBits,
			[In] bool dsr,
			[In] bool dtr,
			[In] DAQ_SerialFlowControl flowControl,
			[In] DAQ_SerialParity parity,
			[In] bool rts,
			[In] DAQ_SerialStopBits stopBits) { m_reader.SetCommParams(commPort, baudRate, cts, dataBits, dsr, dtr, flowControl, parity, rts, stopBits); }

	[DispId (123)]
	public virtual void NextStep() { m_reader.NextStep(); }

	[DispId (124)]
	public virtual void PingStatus() { m_reader.PingStatus(); }

	[DispId (125)]
	public virtual void ResetErrors() { m_reader.ResetErrors(); }

	[DispId (126)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string GetClamshell() { return (string)m_reader.GetClamshell(); }

	/// <summary>
	/// PinTestDetect takes a current threshold and returns a bool, while PinTest, on the monitor
	/// interface, takes the same pin and voltage but returns a float.
	/// </summary>
	[DispId (128)]
	public virtual bool PinTestDetect(
			[In] int pin,
			[In] float voltage,
			[In] float currentThreshold) { return (bool)m_reader.PinTestDetect(pin, voltage, currentThreshold); }

	[DispId (129)]
	public virtual void MonitorChannels() { m_reader.MonitorChannels(); }

	[DispId (130)]
	public virtual void SetMolecularRun(
			[In] bool molecular) { m_reader.SetMolecularRun(molecular); }

	[DispId (131)]
	public virtual void PauseScript() { m_reader.PauseScript(); }

	/// <summary>
	/// C# copies the default of 1000 into each caller's call site at compile time, so changing it
	/// here reaches callers only when they are rebuilt.
	/// </summary>
	[DispId (132)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string SendSyncCommand(
			[In, MarshalAs (UnmanagedType.BStr)] string command,
			[In] int lngTimeoutMS = 1000) { return (string)m_reader.SendSyncCommand(command, lngTimeoutMS); }

	[DispId (133)]
	public virtual void SetHeatTemp(
			float fltHeatTemp) { m_reader.SetHeatTemp(fltHeatTemp); }

	/// <summary>
	/// The getter and the setter share DispId 134 because they are the two accessors of one
	/// ConfigureMonitorChannels property.
	/// </summary>
	[SpecialName]
	[DispId (134)]
	public virtual Array get_ConfigureMonitorChannels() { return (Array)m_reader.get_ConfigureMonitorChannels(); }

	/// <summary>
	/// The channel array goes by reference, so the component can replace it, and the caller's
	/// variable then points to the replacement.
	/// </summary>
	[SpecialName]
	[DispId (134)]
	public virtual void set_ConfigureMonitorChannels(
			[In] ref Array channels) { m_reader.set_ConfigureMonitorChannels(ref channels); }

	[DispId (135)]
	public virtual void ResetConfigureMonitorChannels() { m_reader.ResetConfigureMonitorChannels(); }

	/// <summary>
	/// Converting the returned number to the enum is not range-checked, so a value outside the
	/// declared members still comes back as a DAQ_FwInitState. The same holds for GetFirmwareType.
	/// </summary>
	[DispId (136)]
	public virtual DAQ_FwInitState GetFwInitState() { return (DAQ_FwInitState)m_reader.GetFwInitState(); }

	[DispId (137)]
	public virtual void ParkMotors() { m_reader.ParkMotors(); }

	[DispId (138)]
	public virtual void SetInstrumentOptionString(
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewOption) { m_reader.SetInstrumentOptionString(bstrNewOption); }

	[DispId (139)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string GetInstrumentOptionString() { return (string)m_reader.GetInstrumentOptionString(); }

	[DispId (140)]
	public virtual void SetInstrumentMnfgString(
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewValue) { m_reader.SetInstrumentMnfgString(bstrNewValue); }

	/// <summary>
	/// The four outputs come in the same order as SetBoardID's inputs (type, revision, serial
	/// number, bstrMfg), so values read here can be passed back unchanged.
	/// </summary>
	[DispId (141)]
	public virtual void GetBoardID(
			[In] DAQ_BordIds BoardID, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrType, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrRevision, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrSerialNo, 
			[MarshalAs (UnmanagedType.BStr)] out string bstrMfg) { m_reader.GetBoardID(BoardID, out bstrType, out bstrRevision, out bstrSerialNo, out bstrMfg); }

	[DispId (142)]
	public virtual void SetInstrumentID(
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewValue) { m_reader.SetInstrumentID(bstrNewValue); }

	[DispId (143)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string GetInstrumentID() { return (string)m_reader.GetInstrumentID(); }

	[DispId (144)]
	public virtual void SetInstrumentSerNum(
			[In, MarshalAs (UnmanagedType.BStr)] string bstrNewSerialNumber) { m_reader.SetInstrumentSerNum(bstrNewSerialNumber); }

	[DispId (145)]
	public virtual void SetBoardID(
			[In] DAQ_BordIds BoardID, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrType, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrRevision, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrSerialNo, 
			[In, MarshalAs (UnmanagedType.BStr)] string bstrMfg) { m_reader.SetBoardID(BoardID, bstrType, bstrRevision, bstrSerialNo, bstrMfg); }

	[DispId (146)]
	public virtual void GetIdn(
			[MarshalAs (UnmanagedType.BStr)] out string firmware, 
			[MarshalAs (UnmanagedType.BStr)] out string productId, 
			[MarshalAs (UnmanagedType.BStr)] out string serialNo, 
			[MarshalAs (UnmanagedType.BStr)] out string clamShell, 
			[MarshalAs (UnmanagedType.BStr)] out string company, 
			[MarshalAs (UnmanagedType.BStr)] out string instName) { m_reader.GetIdn(out firmware, out productId, out serialNo, out clamShell, out company, out instName); }

	[DispId (147)]
	public virtual DAQ_FirmwareType GetFirmwareType() { return (DAQ_FirmwareType)m_reader.GetFirmwareType(); }

	[DispId (148)]
	public virtual int GetScriptChecksum() { return (int)m_reader.GetScriptChecksum(); }

	/// <summary>
	/// DAQ_CU_IDs starts at 1, so default(DAQ_CU_IDs) is 0 and names no member, yet it is forwarded
	/// here without any check.
	/// </summary>
	[DispId (149)]
	public virtual void CuSetDataRate(
			[In] DAQ_CU_IDs enuCUID, 
			[In] float fltNewRate) { m_reader.CuSetDataRate(enuCUID, fltNewRate); }

	[DispId (150)]
	public virtual float CuGetDataRate(
			[In] DAQ_CU_IDs enuCUID) { return (float)m_reader.CuGetDataRate(enuCUID); }

	[DispId (151)]
	public virtual void RunMcPlus() { m_reader.RunMcPlus(); }

	[DispId (152)]
	public virtual void RunMcCell() { m_reader.RunMcCell(); }

	[DispId (153)]
	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string GetInstrumentType() { return (string)m_reader.GetInstrumentType(); }

	[DispId (154)]
	public virtual void SetInstrumentType(
			[In, MarshalAs (UnmanagedType.BStr)] string pVal) { m_reader.SetInstrumentType(pVal); }

	[DispId (155)]
	public virtual void AnalyzePacket(
			[In, MarshalAs (UnmanagedType.BStr)] string PacketFileName, 
			[In, MarshalAs (UnmanagedType.BStr)] string ResultsFileName) { m_reader.AnalyzePacket(PacketFileName, ResultsFileName); }

	[DispId (156)]
	public virtual void TriggerEvents() { m_reader.TriggerEvents(); }

	/// <summary>
	/// This class keeps no logging state, so a stop without a start, or two starts in a row, is
	/// handled by the component alone.
	/// </summary>
	[DispId (157)]
	public virtual void StartPacketLogging(
			[In, MarshalAs (UnmanagedType.BStr)] string LogFilePath) { m_reader.StartPacketLogging(LogFilePath); }

	[DispId (158)]
	public virtual void StopPacketLogging() { m_reader.StopPacketLogging(); }

	[DispId (161)]
	public virtual void SendInitialize() { m_reader.SendInitialize(); }

	/// <summary>
	/// Members without a DispId belong to the non-dispatch interfaces (data, replay, monitor). They
	/// are reached only through those interfaces' vtables.
	/// </summary>
	public virtual void GetRawData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.GetRawData(pAlloc, out pdwLength, ppData); }

	/// <summary>
	/// Like GetRawData and the Replay*Data methods, this passes ppData by value. Whatever the
	/// component returns through it must therefore be written at that address, and the caller's own
	/// IntPtr variable is not changed by the call.
	/// </summary>
	public virtual void GetPressureData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.GetPressureData(pAlloc, out pdwLength, ppData); }

	public virtual void GetTemperatureData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.GetTemperatureData(pAlloc, out pdwLength, ppData); }

	public virtual void GetElectricalData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.GetElectricalData(pAlloc, out pdwLength, ppData); }

	/// <summary>
	/// This class keeps no state that enforces calling StartPacketFile before ReplayPacketFile or
	/// the Replay*Data methods, or EndPacketFile after them, so the component alone decides how it
	/// handles calls made in another order.
	/// </summary>
	public virtual void StartPacketFile(
			[In, MarshalAs (UnmanagedType.BStr)] string fileName) { m_reader.StartPacketFile(fileName); }

	/// <summary>
	/// The sbyte return is a one-byte signed value passed straight back from the component.
	/// </summary>
	public virtual sbyte ReplayPacketFile(
			[In] int bufSize) { return (sbyte)m_reader.ReplayPacketFile(bufSize); }

	public virtual void ReplayRawData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.ReplayRawData(pAlloc, out pdwLength, ppData); }

	public virtual void ReplayPressureData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.ReplayPressureData(pAlloc, out pdwLength, ppData); }

	public virtual void ReplayTemperatureData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.ReplayTemperatureData(pAlloc, out pdwLength, ppData); }

	public virtual void ReplayElectricalData(
			[In, MarshalAs (UnmanagedType.Interface)] IMalloc pAlloc, 
			out uint pdwLength, 
			[Out] IntPtr ppData) { m_reader.ReplayElectricalData(pAlloc, out pdwLength, ppData); }

	public virtual void EndPacketFile() { m_reader.EndPacketFile(); }

	public virtual void SetLidOpen(
			[In] bool val) { m_reader.SetLidOpen(val); }

	/// <summary>
	/// The chip-detect flag has a getter, GetChipDetect, but the lid flag set by SetLidOpen has no
	/// getter in this class.
	/// </summary>
	public virtual void SetChipDetect(
			[In] bool val) { m_reader.SetChipDetect(val); }

	public virtual void SetSimulationSpeed(
			[In] DAQ_ReaderSimulationSpeed val) { m_reader.SetSimulationSpeed(val); }

	public virtual float PinTest(
			[In] int pin,
			[In] float voltage) { return (float)m_reader.PinTest(pin, voltage); }

	/// <summary>
	/// This member is hidden from type-library browsers in the same way as ReSync.
	/// </summary>
	[TypeLibFunc (TypeLibFuncFlags.FHidden)]
	public virtual void ResumeStatusCheck(
			[In] bool resume) { m_reader.ResumeStatusCheck(resume); }

	[return: MarshalAs (UnmanagedType.BStr)]
	public virtual string SendTerminalCommand(
			[In, MarshalAs (UnmanagedType.BStr)] string cmd) { return (string)m_reader.SendTerminalCommand(cmd); }

	public virtual void IgnoreInstrumentErrors(
			[In] bool ignore) { m_reader.IgnoreInstrumentErrors(ignore); }

	/// <summary>
	/// Each snapshot getter fills all its out arguments in a single call, and the dynamic call
	/// writes them back to the caller's variables after the component returns.
	/// </summary>
	public virtual void GetRawDataSnapshot(
			out float red, 
			out float blue, 
			out int scriptStep) { m_reader.GetRawDataSnapshot(out red, out blue, out scriptStep); }

	public virtual void GetPressureSnapshot(
			out float pressure, 
			out float vert, 
			out float horz, 
			out float debug) { m_reader.GetPressureSnapshot(out pressure, out vert, out horz, out debug); }

	/// <summary>
	/// The @ lets the keyword internal serve as a parameter name; in metadata the parameter is
	/// named internal.
	/// </summary>
	public virtual void GetTemperatureSnapshot(
			out float @internal, 
			out float external) { m_reader.GetTemperatureSnapshot(out @internal, out external); }

	/// <summary>
	/// The component decides the element type and the length of the returned array, and nothing
	/// here checks either.
	/// </summary>
	public virtual void GetElectricalSnapshot(
			out Array data) { m_reader.GetElectricalSnapshot(out data); }

	public virtual void GetRxTraffic(
			out float SmoothedBps, 
			out float PeakMinBps, 
			out float PeakMaxBps) { m_reader.GetRxTraffic(out SmoothedBps, out PeakMinBps, out PeakMaxBps); }

	public virtual bool GetChipDetect() { return (bool)m_reader.GetChipDetect(); }
}

// ENUMS
[Guid ("4EE88084-7CB9-49D3-90E7-652B87061F8A")]
public enum DAQ_BordIds {
	/// <summary>
	/// The values are implicit and start at 0, so the four boards are 0 to 3 and a default
	/// DAQ_BordIds is DAQ_MMABoardID.
	/// </summary>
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
	/// <summary>
	/// Molecular is 0 and Cells is 1, so a default DAQ_FirmwareType reads as molecular rather than
	/// as unknown, unlike DAQ_FwInitState.
	/// </summary>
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
	/// <summary>
	/// This member is 4, an end marker that follows ColdStart=1, WarmStart=2 and FW_Restart=3, and
	/// is not itself a start type.
	/// </summary>
	DAQ_FwInitState_MAX
}

[Guid ("CAE99293-2678-4DA0-A4E9-591ABD982CAD")]
public enum DAQ_ProgressTaskIds {
	/// <summary>
	/// The values run SCRIPT_DOWNLOAD=0, FIRMWARE_DOWNLOAD=1 and SCRIPT_EXECUTION=2.
	/// </summary>
	DAQ_PTID_SCRIPT_DOWNLOAD,
	DAQ_PTID_FIRMWARE_DOWNLOAD,
	DAQ_PTID_SCRIPT_EXECUTION,
	/// <summary>
	/// This member is 3, an end marker rather than a task.
	/// </summary>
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
