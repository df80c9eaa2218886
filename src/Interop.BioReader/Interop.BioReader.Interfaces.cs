/*
 * Declares managed views of four COM interfaces for a reader instrument, so .NET code can drive an
 * unmanaged component through runtime callable wrappers. IDAQBioReader is the main command
 * surface, and its GetStatus hands back an IDAQReaderStatus whose properties expose flags and
 * counters. IDAQReaderData and IDAQReaderMonitor derive only from IUnknown, so they have no
 * late-bound path and are called strictly by vtable slot. Each member is an InternalCall stub with
 * no managed body, so the runtime forwards every call to the COM object and marshals arguments as
 * the attributes direct. Changing a Guid, the member order or a signature breaks binding to the
 * registered component.
 */
namespace Interop.BioReader
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// TypeLibType combines the Dual and Dispatchable flags, so this interface can be called
    /// either through the vtable or through IDispatch. Member order and DispIds must both match the
    /// registered type library, so do not reorder, insert or renumber members.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("42058061-CC17-11D6-8AEF-00010236D807")]
    public interface IDAQBioReader
    {
        /// <summary>
        /// DispIds mix decimal and hex literals, so 100 here is 0x64 and the next member is 0x65.
        /// The sequence mostly runs on by one, with gaps such as 0x66 to 0x69 and 0x7f left unused.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(100)]
        void DownloadFirmware([In, MarshalAs(UnmanagedType.BStr)] string firmwareFile);
        /// <summary>
        /// MarshalAs Struct on a ref object passes a VARIANT by reference, so the callee reads the
        /// boxed script and can replace it, and the caller sees any replacement after the call. The
        /// bool return crosses as a VARIANT_BOOL, which is the COM interop default.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x65)]
        bool DownloadScript([In, MarshalAs(UnmanagedType.Struct)] ref object script);
        /// <summary>
        /// The returned interface pointer is wrapped in a runtime callable wrapper typed as
        /// IDAQReaderStatus, which is declared at the end of this namespace.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6a)][return: MarshalAs(UnmanagedType.Interface)]
        IDAQReaderStatus GetStatus();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6b)]
        void GoOffline();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6c)]
        bool IsOnline();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(110)]
        void PrepareExit();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x6f)]
        void ResetBuffers();
        /// <summary>
        /// This call is Hidden in the type library. The timeout is given in milliseconds.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FHidden), DispId(0x70)]
        bool ReSync([In] int timeoutMsec);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x71)]
        bool SendCommand([In, MarshalAs(UnmanagedType.BStr)] string command);
        /// <summary>
        /// StartCU and StopCU take a plain int, while CuSetDataRate and CuGetDataRate name a unit
        /// through DAQ_CU_IDs. An enum marshals as its underlying integer type, so both forms cross
        /// as integers.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x73)]
        void StartCU([In] int cu);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x74)]
        void StartRun();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x75)]
        void StopCU([In] int cu);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x76)]
        void StopCU_All();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x77)]
        void StopRun();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(120)]
        void TryGoingOnline([In] int port, [In] bool softMode);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x79)]
        void SetSimulationMode([In, MarshalAs(UnmanagedType.BStr)] string simulationFile);
        /// <summary>
        /// Argument order fixes the layout the callee reads. commPort and dataBits are 16-bit
        /// shorts, baudRate is a 32-bit int, the bools are VARIANT_BOOLs and the three enums cross
        /// as integers. Because of this, swapping two same-typed flags such as cts and dsr still
        /// compiles but silently changes their meaning.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7a)]
        void SetCommParams([In] short commPort, [In] int baudRate, [In] bool cts, [In] short dataBits, [In] bool dsr, [In] bool dtr, [In] DAQ_SerialFlowControl flowControl, [In] DAQ_SerialParity parity, [In] bool rts, [In] DAQ_SerialStopBits stopBits);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7b)]
        void NextStep();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7c)]
        void PingStatus();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7d)]
        void ResetErrors();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x7e)][return: MarshalAs(UnmanagedType.BStr)]
        string GetClamshell();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x80)]
        bool PinTestDetect([In] int pin, [In] float voltage, [In] float currentThreshold);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x81)]
        void MonitorChannels();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(130)]
        void SetMolecularRun([In] bool molecular);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x83)]
        void PauseScript();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x84)][return: MarshalAs(UnmanagedType.BStr)]
        string SendSyncCommand([In, MarshalAs(UnmanagedType.BStr)] string command, [In] int lngTimeoutMS = 1000);
        /// <summary>
        /// SetHeatTemp has no [In] mark, which makes no difference for a by-value float; the value
        /// crosses as a 4-byte single.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x85)]
        void SetHeatTemp(float fltHeatTemp);
        /// <summary>
        /// The getter and setter share DispId 0x86, which is how a dispatch property is modelled.
        /// Late-bound calls choose between them by invocation kind (property get or put), while
        /// vtable calls use their two consecutive slots. The array crosses as a SAFEARRAY, and
        /// because the setter passes it by reference the callee can hand back a different array.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x86)]
        Array get_ConfigureMonitorChannels();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x86)]
        void set_ConfigureMonitorChannels([In] ref Array channels);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x87)]
        void ResetConfigureMonitorChannels();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x88)]
        DAQ_FwInitState GetFwInitState();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x89)]
        void ParkMotors();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8a)]
        void SetInstrumentOptionString([In, MarshalAs(UnmanagedType.BStr)] string bstrNewOption);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8b)][return: MarshalAs(UnmanagedType.BStr)]
        string GetInstrumentOptionString();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(140)]
        void SetInstrumentMnfgString([In, MarshalAs(UnmanagedType.BStr)] string bstrNewValue);
        /// <summary>
        /// Each out string arrives as a BSTR that the interop marshaler converts to a managed
        /// string and frees, so callers never handle the BSTR. SetBoardID takes the same four
        /// strings, in the same order, as inputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8d)]
        void GetBoardID([In] DAQ_BordIds BoardID, [MarshalAs(UnmanagedType.BStr)] out string bstrType, [MarshalAs(UnmanagedType.BStr)] out string bstrRevision, [MarshalAs(UnmanagedType.BStr)] out string bstrSerialNo, [MarshalAs(UnmanagedType.BStr)] out string bstrMfg);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8e)]
        void SetInstrumentID([In, MarshalAs(UnmanagedType.BStr)] string bstrNewValue);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x8f)][return: MarshalAs(UnmanagedType.BStr)]
        string GetInstrumentID();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x90)]
        void SetInstrumentSerNum([In, MarshalAs(UnmanagedType.BStr)] string bstrNewSerialNumber);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x91)]
        void SetBoardID([In] DAQ_BordIds BoardID, [In, MarshalAs(UnmanagedType.BStr)] string bstrType, [In, MarshalAs(UnmanagedType.BStr)] string bstrRevision, [In, MarshalAs(UnmanagedType.BStr)] string bstrSerialNo, [In, MarshalAs(UnmanagedType.BStr)] string bstrMfg);
        /// <summary>
        /// All six values come back in one call. Since every one is a string, putting the arguments
        /// in the wrong order still compiles but mislabels the fields.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x92)]
        void GetIdn([MarshalAs(UnmanagedType.BStr)] out string firmware, [MarshalAs(UnmanagedType.BStr)] out string productId, [MarshalAs(UnmanagedType.BStr)] out string serialNo, [MarshalAs(UnmanagedType.BStr)] out string clamShell, [MarshalAs(UnmanagedType.BStr)] out string company, [MarshalAs(UnmanagedType.BStr)] out string instName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x93)]
        DAQ_FirmwareType GetFirmwareType();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x94)]
        int GetScriptChecksum();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x95)]
        void CuSetDataRate([In] DAQ_CU_IDs enuCUID, [In] float fltNewRate);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(150)]
        float CuGetDataRate([In] DAQ_CU_IDs enuCUID);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x97)]
        void RunMcPlus();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x98)]
        void RunMcCell();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x99)][return: MarshalAs(UnmanagedType.BStr)]
        string GetInstrumentType();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9a)]
        void SetInstrumentType([In, MarshalAs(UnmanagedType.BStr)] string pVal);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9b)]
        void AnalyzePacket([In, MarshalAs(UnmanagedType.BStr)] string PacketFileName, [In, MarshalAs(UnmanagedType.BStr)] string ResultsFileName);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9c)]
        void TriggerEvents();
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9d)]
        void StartPacketLogging([In, MarshalAs(UnmanagedType.BStr)] string LogFilePath);
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0x9e)]
        void StopPacketLogging();
        /// <summary>
        /// SendInitialize uses 0xa1, which leaves 0x9f and 0xa0 unused after StopPacketLogging. A
        /// new member must not reuse an existing DispId.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), DispId(0xa1)]
        void SendInitialize();
    }

    /// <summary>
    /// This interface derives only from IUnknown, so there is no IDispatch path and each method is
    /// bound by its slot position. ComConversionLoss marks that these signatures carry less detail
    /// than the type library, which shows in ppData being a plain IntPtr passed by value.
    /// </summary>
    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsIUnknown), Guid("CCD51610-D4C3-11D6-8AEF-00010236D807"), ComConversionLoss]
    public interface IDAQReaderData
    {
        /// <summary>
        /// All four getters share one shape: the caller supplies an IMalloc, receives a length in
        /// pdwLength, and passes in ppData an address through which the callee writes its result.
        /// Because ppData is a by-value IntPtr, the caller must supply that address and read the
        /// result from it after the call. The signature does not state the unit of pdwLength.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetRawData([In, MarshalAs(UnmanagedType.Interface)] IMalloc pAlloc, [Out] out uint pdwLength, [Out] IntPtr ppData);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetPressureData([In, MarshalAs(UnmanagedType.Interface)] IMalloc pAlloc, [Out] out uint pdwLength, [Out] IntPtr ppData);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetTemperatureData([In, MarshalAs(UnmanagedType.Interface)] IMalloc pAlloc, [Out] out uint pdwLength, [Out] IntPtr ppData);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetElectricalData([In, MarshalAs(UnmanagedType.Interface)] IMalloc pAlloc, [Out] out uint pdwLength, [Out] IntPtr ppData);
    }

    /// <summary>
    /// TypeLibType is the OleAutomation flag, so arguments are limited to
    /// automation-compatible types. The interface has no DispIds, which means it cannot be reached
    /// through late binding and depends on member order.
    /// </summary>
    [ComImport, Guid("A082D3BC-11C1-40DE-935A-83024FC4583B"), TypeLibType(TypeLibTypeFlags.FOleAutomation), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IDAQReaderMonitor
    {
        /// <summary>
        /// bool arguments on this interface cross as VARIANT_BOOL, which fits the OleAutomation
        /// flag on the interface.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetLidOpen([In] bool val);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetChipDetect([In] bool val);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetSimulationSpeed([In] DAQ_ReaderSimulationSpeed val);
        /// <summary>
        /// PinTest returns a float reading, while IDAQBioReader.PinTestDetect takes a current
        /// threshold and returns only a bool.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        float PinTest([In] int pin, [In] float voltage);
        /// <summary>
        /// TypeLibFunc is the Hidden flag, so browsers and late-bound tools do not list this
        /// call. Passing false suspends the periodic status check and passing true resumes it.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall), TypeLibFunc(TypeLibFuncFlags.FHidden)]
        void ResumeStatusCheck([In] bool resume);
        /// <summary>
        /// The command and the reply are both BSTRs converted by the marshaler. This path is
        /// separate from IDAQBioReader.SendSyncCommand and takes no timeout.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)][return: MarshalAs(UnmanagedType.BStr)]
        string SendTerminalCommand([In, MarshalAs(UnmanagedType.BStr)] string cmd);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void IgnoreInstrumentErrors([In] bool ignore);
        /// <summary>
        /// The snapshot calls return single current values through out parameters, while
        /// IDAQReaderData returns them through caller-supplied buffers. The out arguments are
        /// positional, so their order must match the slot's signature.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetRawDataSnapshot(out float red, out float blue, out int scriptStep);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetPressureSnapshot(out float pressure, out float vert, out float horz, out float debug);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetTemperatureSnapshot(out float @internal, out float external);
        /// <summary>
        /// The out Array is a SAFEARRAY turned into a managed System.Array. The callee decides its
        /// element type and rank, so callers check them before casting.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetElectricalSnapshot(out Array data);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void GetRxTraffic(out float SmoothedBps, out float PeakMinBps, out float PeakMaxBps);
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool GetChipDetect();
    }

    /// <summary>
    /// Like IDAQBioReader, this interface is dual, so its properties can be reached through
    /// IDispatch by DispIds 1 to 12 or through the vtable in declaration order. Each property
    /// declares both a getter and a setter, and both accessors carry the property's DispId.
    /// </summary>
    [ComImport, TypeLibType(TypeLibTypeFlags.FDual | TypeLibTypeFlags.FDispatchable), Guid("42058062-CC17-11D6-8AEF-00010236D807")]
    public interface IDAQReaderStatus
    {
        [DispId(1)]
        bool Initialized { [MethodImpl(MethodImplOptions.InternalCall), DispId(1)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(1)][param: In] set; }
        [DispId(2)]
        bool LidOpen { [MethodImpl(MethodImplOptions.InternalCall), DispId(2)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(2)][param: In] set; }
        [DispId(3)]
        bool NoStart { [MethodImpl(MethodImplOptions.InternalCall), DispId(3)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(3)][param: In] set; }
        [DispId(4)]
        bool TestRunning { [MethodImpl(MethodImplOptions.InternalCall), DispId(4)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(4)][param: In] set; }
        [DispId(5)]
        bool ChipPresent { [MethodImpl(MethodImplOptions.InternalCall), DispId(5)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(5)][param: In] set; }
        [DispId(6)]
        bool HeaterOn { [MethodImpl(MethodImplOptions.InternalCall), DispId(6)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(6)][param: In] set; }
        [DispId(7)]
        bool RedLaserOn { [MethodImpl(MethodImplOptions.InternalCall), DispId(7)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(7)][param: In] set; }
        [DispId(8)]
        bool BlueLedOn { [MethodImpl(MethodImplOptions.InternalCall), DispId(8)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(8)][param: In] set; }
        /// <summary>
        /// CurrentScriptStep and NumErrors are 32-bit ints, while the flag properties around them
        /// cross as VARIANT_BOOLs.
        /// </summary>
        [DispId(9)]
        int CurrentScriptStep { [MethodImpl(MethodImplOptions.InternalCall), DispId(9)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(9)][param: In] set; }
        [DispId(10)]
        int NumErrors { [MethodImpl(MethodImplOptions.InternalCall), DispId(10)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(10)][param: In] set; }
        /// <summary>
        /// TestProperty is a VARIANT, so any automation value can be stored in it. It is the only
        /// property not typed as bool or int.
        /// </summary>
        [DispId(11)]
        object TestProperty { [MethodImpl(MethodImplOptions.InternalCall), DispId(11)][return: MarshalAs(UnmanagedType.Struct)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(11)][param: In, MarshalAs(UnmanagedType.Struct)] set; }
        [DispId(12)]
        bool NotReady { [MethodImpl(MethodImplOptions.InternalCall), DispId(12)] get; [MethodImpl(MethodImplOptions.InternalCall), DispId(12)][param: In] set; }
    }
}
