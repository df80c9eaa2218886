/*
 * Declares how managed code talks to a native data-acquisition COM server: three enums give names
 * to numeric error codes, initialization states and packet modes, and IDAQInstrumentControl maps
 * each native method onto a managed signature. The interface is IUnknown-based, so the runtime
 * calls each method through the vtable slot that matches its position in the declaration. The
 * MarshalAs attributes decide how strings, interfaces and bools cross the boundary.
 * InitConnection, InitConnection2 and TryGoingOnline take no connection argument and return an int
 * with an initialization state and a saved file name, while every other method except PID takes an
 * int hConn first.
 */
using Interop.DataAcqServer;
using System;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;

namespace Interop.DataAcqServer
{
    #region Enumerations
    /// <summary>
    /// Codes come in bands bounded by marker members: instrument codes run above
    /// ErrFirstInstrumentError (511) up to ErrLastInstrumentError (1023), reader codes from 1024 to
    /// 1535, and acquisition-server codes from 1536 to 2047. A range test against the markers
    /// classifies a value, so 1030 falls in the reader band. Each First marker sits one below its
    /// band's first named code, as 511 does before 512.
    /// </summary>
    [Guid("42EBE7A0-CA72-11D6-8AEE-0050DA2EBF46")]
    public enum DAQ_ERROR_CODES
    {
        ErrFirstInstrumentError = 511,
        ErrVoltCalibration = 512,
        ErrAmpCalibration = 513,
        ErrLidOpened = 514,
        ErrXOffReceived = 515,
        ErrNoScript = 516,
        ErrScriptLinesUnordered = 517,
        ErrVoltOffset = 518,
        ErrAmpOffset = 519,
        ErrVoltOffset32 = 520,
        ErrAmpOffset32 = 521,
        ErrTempOffset = 522,
        ErrBadCommand = 523,
        ErrMMABoardID = 524,
        ErrMHVBoardID = 525,
        ErrMOPBoardID = 526,
        ErrMPCBoardID = 527,
        ErrMMAWrite = 528,
        ErrMHVWrite = 529,
        ErrMOPWrite = 530,
        ErrMMAEEprom = 531,
        ErrMHVEEprom = 532,
        ErrMOPEEprom = 533,
        ErrMOPHomeInitial = 534,
        ErrMOPCheckSum1 = 535,
        ErrMOPCheckSum2 = 536,
        ErrMOPCheckSum3 = 537,
        ErrMOPCheckSum4 = 538,
        ErrMOPHomeLast = 539,
        ErrMOPGain = 540,
        ErrMOPTilt = 541,
        ErrMOPFocus = 542,
        ErrLEDGainFactor = 543,
        ErrMMACalFactors = 544,
        ErrMMACheckSum1 = 545,
        ErrMMACheckSum2 = 546,
        ErrTypeCode = 547,
        ErrSerialNumber = 548,
        ErrManufacturerCode = 549,
        ErrLightSwitchHorizontal = 550,
        ErrHStepLost = 551,
        ErrHScan = 552,
        ErrMotorPos = 553,
        ErrLightSwitchVertical = 554,
        ErrVStepLost = 555,
        ErrVScan = 556,
        ErrMaxFocus = 557,
        ErrNoDye = 558,
        ErrSignalOverflow = 559,
        ErrFocusStepTooLong = 560,
        ErrLidSensor = 561,
        ErrClog = 562,
        ErrLeackageDetected = 563,
        ErrPressureOffset = 564,
        ErrSerOut = 565,
        ErrNoStartAllowed = 566,
        ErrOptionMissing = 567,
        ErrFwMode = 568,
        ErrMOPDataError = 569,
        ErrFanError = 570,
        ErrLaserHot = 571,
        ErrDataIn = 572,
        ErrSerialIn = 573,
        ErrRawDataLost = 574,
        /// <summary>
        /// Values between a band's last named code and its Last marker (575 to 1022 here) have no
        /// enum name, so ToString returns the bare number, yet they still pass the band's range
        /// test.
        /// </summary>
        ErrLastInstrumentError = 1023,
        ErrFirstReaderError = 1024,
        ErrCommPort = 1025,
        ErrOpenSimulationFile = 1026,
        ErrOpenPacketFile = 1027,
        ErrReadPacketFile = 1028,
        ErrFWDownloadFailed = 1029,
        ErrDownloadScript = 1030,
        ErrNotOnline = 1031,
        ErrUnknown = 1032,
        ErrStringTooLong = 1033,
        ErrStringContainsInvalidChars = 1034,
        ErrBufferError = 1035,
        ErrCommPortGeneralError = 1036,
        ErrDataLossCuTooSmall = 1037,
        ErrDataLossCuTooLarge = 1038,
        ErrDataLossCuChecksumMismatch = 1039,
        ErrDataLossCuUnknown = 1040,
        ErrDataLossCuCounterMismatch = 1041,
        ErrMustBeOffline = 1042,
        ErrOpenResultFile = 1043,
        ErrUnexpected = 1044,
        ErrReplyTimeout = 1045,
        ErrReplyAbort = 1046,
        ErrFWCrash = 1047,
        ErrWrongOrNoCardridge = 1048,
        ErrLastReaderError = 1535,
        ErrFirstDAQError = 1536,
        ErrUserAborted = 1537,
        ErrInstrumentWentOffline = 1538,
        ErrAlreadyRunning = 1539,
        ErrFailedOnline = 1540,
        ErrForcedFirmwareDownload = 1541,
        ErrAutoFirmwareDownload = 1542,
        ErrWrongFirmware = 1543,
        ErrAlreadyConnected = 1544,
        ErrWritePacketFile = 1545,
        ErrOnRestore = 1546,
        ErrPinTestWait = 1547,
        ErrInstrumentConnectTimeout = 1548,
        ErrFirmwareDownloadCanceled = 1549,
        ErrIVCheckFailed = 1550,
        ErrLidOpenDuringRun = 1551,
        ErrClamshellDetectFailed = 1552,
        ErrWrongClamshell = 1553,
        ErrSetParams = 1554,
        ErrSetMolecularRun = 1555,
        ErrPinTestFailed = 1556,
        ErrMonitorChannels = 1557,
        ErrStartRun = 1558,
        ErrProcessRawData = 1559,
        ErrGetRawData = 1560,
        ErrProcessPressure = 1561,
        ErrGetPressure = 1562,
        ErrProcessTemp = 1563,
        ErrGetTemp = 1564,
        ErrProcessIVData = 1565,
        ErrGetIVData = 1566,
        ErrAbortedInternal = 1567,
        ErrFirmwareDownloadFailed = 1568,
        ErrNoChip = 1569,
        ErrDataTimeoutDuringRun = 1570,
        ErrLastDAQError = 2047,
        /// <summary>
        /// ErrLastError (3000) lies above ErrLastDAQError (2047), so it matches none of the band
        /// range tests.
        /// </summary>
        ErrLastError = 3000
    }

    /// <summary>
    /// The values 0 to 4 are distinct states written in hex, and the enum has no Flags attribute.
    /// DAQIS_MONITORED (3) equals DAQIS_RUNNING | DAQIS_RUN_COMPLETE bitwise, so states must be
    /// compared with equality, not masked with &amp;.
    /// </summary>
    [Guid("6748CFA0-D181-11D6-8AEF-00010236D807")]
    public enum DAQ_Initialization_State
    {
        /// <summary>
        /// This is 0, which is also the default an unassigned field of this enum type holds.
        /// </summary>
        DAQIS_NORMAL = 0x00000000,
        DAQIS_RUNNING = 0x00000001,
        DAQIS_RUN_COMPLETE = 0x00000002,
        DAQIS_MONITORED = 0x00000003,
        DAQIS_MONITORED_RUNNING = 0x00000004
    }

    /// <summary>
    /// Members take 0, 1 and 2 from their order, so inserting or reordering one renumbers every
    /// member after it, and any value stored or passed as a plain int would then mean something
    /// else.
    /// </summary>
    [Guid("86BAD4B2-B3A6-11D6-8AE7-0050DA2EBF46")]
    public enum DAQ_PACKET_MODE
    {
        DAQPM_NORMAL,
        DAQPM_PACKET_NOTIFICATION,
        DAQPM_PACKET_SAVE_TO_DC
    }
    #endregion
}

namespace Interop.DataAcqServer
{
    /// <summary>
    /// ComImport with InterfaceIsIUnknown makes the runtime dispatch each method through the vtable
    /// slot, after IUnknown's three, that matches its declaration order, so adding, removing or
    /// reordering a member sends every later call to the wrong native function. No method has
    /// PreserveSig, so each native method returns an HRESULT. A failure code is thrown as an
    /// exception, and the declared return value comes from the native method's final out parameter.
    /// </summary>
    [ComImport]
    [TypeLibType(TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FOleAutomation)]
    [Guid("1E5DA4AF-B398-11D6-8AE7-0050DA2EBF46")]
    [InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IDAQInstrumentControl
    {
        /// <summary>
        /// Strings cross as BSTRs, and the out file name arrives as a BSTR that the marshaller
        /// turns into a string and frees. The bools cross as VARIANT_BOOL, the default for COM
        /// interfaces. When the HRESULT signals failure an exception is thrown, so the caller
        /// receives neither the int nor the out values.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        int InitConnection([In] [MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In] [MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] int clientProcessID, out Interop.DataAcqServer.DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void TerminateConnection([In] int hConn);
        /// <summary>
        /// StartRun, ExecuteScript and the Start...Test methods all pass the connection handle, an
        /// IChipset interface pointer and a packet-file name, and StartGenInstrumentTest adds a
        /// command string at the end.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartRun([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainerFilename, [In] bool downloadScript, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ExecuteScript([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StopRun([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void ShowReaderStatus([In] int hConn, [In] int hParentWnd, [In] bool show);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void DownloadFirmware([In] int hConn, [In] [MarshalAs(UnmanagedType.BStr)] string firmwareFile);
        /// <summary>
        /// GetDataContainer and GetReader hand back COM interface pointers wrapped in
        /// runtime-callable wrappers. Each wrapper holds a reference on the native object until it
        /// is collected or released with Marshal.ReleaseComObject.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        AgtDataContainer.IChipset GetDataContainer([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        BioReader.DAQBioReader GetReader([In] int hConn);
        /// <summary>
        /// mode crosses as a plain int, so an enum value must be cast, and the int from
        /// GetPacketMode may hold numbers that match no enum member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetPacketMode([In] int hConn, [In] int mode);
        [MethodImpl(MethodImplOptions.InternalCall)]
        int GetPacketMode([In] int hConn);
        /// <summary>
        /// The bool is the native method's final out parameter, not its HRESULT, so a false return
        /// and a thrown exception are different outcomes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        bool SendCommand([In] int hConn, [In] [MarshalAs(UnmanagedType.BStr)] string command);
        /// <summary>
        /// Takes the same parameters as InitConnection, plus an IDAQInstrumentControlNotify sink
        /// placed just before the out parameters. The native signature fixes argument order, so the
        /// sink must stay in that position.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        int InitConnection2([In] [MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In] [MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] int clientProcessID, [In] [MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename);
        /// <summary>
        /// The sink is a COM interface pointer, so a managed object passed here is exposed to the
        /// server through a COM-callable wrapper, as it is for Advice and InitConnection2.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UnAdvise([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents);
        /// <summary>
        /// Adds commPort and a third out value, ppReader, which arrives wrapped as a DAQBioReader.
        /// softMode and clientProcessID appear in the opposite order from InitConnection, so
        /// positional argument lists are not interchangeable between the two.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        int TryGoingOnline([In] [MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In] [MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] int commPort, [In] int clientProcessID, [In] bool softMode, [In] [MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename, [MarshalAs(UnmanagedType.Interface)] out BioReader.DAQBioReader ppReader);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartTiltCorrectAutomaticTest([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainer, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartOpticalDriveTest([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainer, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartOpticalPitchTest([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainer, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartLedFocus([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainer, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void StartGenInstrumentTest([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] AgtDataContainer.IChipset pDC, [In] [MarshalAs(UnmanagedType.BStr)] string dataContainer, [In] [MarshalAs(UnmanagedType.BStr)] string packetFile, [In] [MarshalAs(UnmanagedType.BStr)] string command);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Advice([In] int hConn, [In] [MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents);
        [MethodImpl(MethodImplOptions.InternalCall)]
        void UserInteractionReply([In] int hConn, [In] int lngRetVal);
        /// <summary>
        /// These get_/set_ pairs are COM properties indexed by hConn. C# cannot declare a named
        /// property with a parameter, so each accessor is a separate SpecialName method with its
        /// own vtable slot, getter before setter. Callers invoke them as methods, e.g.
        /// set_StopRunOnError(hConn, true).
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_IVCheckEnabled([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_IVCheckEnabled([In] int hConn, [In] bool pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_ChipDetectionEnabled([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_ChipDetectionEnabled([In] int hConn, [In] bool pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_StopRunOnError([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_StopRunOnError([In] int hConn, [In] bool pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_IgnoreAssayType([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_IgnoreAssayType([In] int hConn, [In] bool pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_WritePacketFile([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_WritePacketFile([In] int hConn, [In] bool pVal);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        bool get_WaitForClientAcknowledgeOnError([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_WaitForClientAcknowledgeOnError([In] int hConn, [In] bool pVal);
        /// <summary>
        /// Unlike the bool pairs above, this getter and setter carry an int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        int get_TryGoingOnlineTimeout([In] int hConn);
        [MethodImpl(MethodImplOptions.InternalCall)]
        [SpecialName]
        void set_TryGoingOnlineTimeout([In] int hConn, [In] int pVal);
        /// <summary>
        /// The same InstrumentOptions interface type flows out of GetInstrumentOptions and into
        /// SetInstrumentOptions, each keyed by hConn.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        InstrumentOptions GetInstrumentOptions([In] int hConn);
        /// <summary>
        /// hConn here lacks the [In] attribute the other methods use, which changes nothing,
        /// because a by-value int is marshalled in only.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall)]
        void SetInstrumentOptions(int hConn, [In] [MarshalAs(UnmanagedType.Interface)] Interop.DataAcqServer.InstrumentOptions InstrumentOptions);
        /// <summary>
        /// The id of the server's process. It follows every slot above, so it moves none of them.
        /// </summary>
        int PID { get; }
    }
}
