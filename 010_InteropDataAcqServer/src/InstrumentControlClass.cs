namespace Interop.DataAcqServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// ComSourceInterfaces names the event source interface as a double-null-terminated list. That
    /// is how _IDAQInstrumentControlNotify_Event is wired to connection points. ClassInterface 0 is
    /// ClassInterfaceType.None, so callers reach members only through the implemented interfaces.
    /// FCanCreate lets the class be created with new.
    /// </summary>
    [ComSourceInterfaces("Interop.DataAcqServer._IDAQInstrumentControlNotify\0\0"), ClassInterface((short) 0), Guid("1E5DA4B2-B398-11D6-8AE7-0050DA2EBF46"), TypeLibType(TypeLibTypeFlags.FCanCreate), ComImport]
    public class InstrumentControlClass : IDAQInstrumentControl, InstrumentControl, _IDAQInstrumentControlNotify_Event, IDAQInstrumentState, IDAQInstrumentMonitor
    {
        /// <summary>
        /// Returns the connection handle used as hConn everywhere else. The result of the
        /// connection attempt comes back in state. savedDataContainerFilename is a BStr filled by
        /// the server.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int InitConnection([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In] int clientProcessID, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename);

        /// <summary>
        /// After this call the handle should not be passed to any other member.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void TerminateConnection([In] int hConn);

        /// <summary>
        /// downloadScript and packetFile are passed through unchanged. Null strings are marshaled
        /// as null BSTRs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartRun([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainerFilename, [In] bool downloadScript, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ExecuteScript([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StopRun([In] int hConn);

        /// <summary>
        /// The parent window handle is passed as a plain int.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ShowReaderStatus([In] int hConn, [In] int hParentWnd, [In] bool show);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void DownloadFirmware([In] int hConn, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile);

        /// <summary>
        /// Returns a COM interface pointer wrapped in a runtime callable wrapper. The caller owns
        /// that reference until it is released.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Interop.TallalorDataContainer.IChipset GetDataContainer([In] int hConn);

        /// <summary>
        /// The reader is returned as a COM interface, with the same wrapper ownership as
        /// GetDataContainer.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern Interop.BioReader.DAQBioReader GetReader([In] int hConn);

        /// <summary>
        /// mode is an untyped int. GetPacketMode returns the same encoding.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetPacketMode([In] int hConn, [In] int mode);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int GetPacketMode([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool SendCommand([In] int hConn, [In, MarshalAs(UnmanagedType.BStr)] string command);

        /// <summary>
        /// Same as InitConnection but also takes the event sink, so callbacks are registered while
        /// the connection is set up.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int InitConnection2([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In] int clientProcessID, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename);

        /// <summary>
        /// Must receive the same sink object passed to Advice or InitConnection2, so the server can
        /// match the registration it removes.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void UnAdvise([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents);

        /// <summary>
        /// Takes a comm port rather than a data container. It returns the handle, the
        /// initialization state, a saved file name and the reader in one call. Its wait time is
        /// governed by get_TryGoingOnlineTimeout and set_TryGoingOnlineTimeout.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int TryGoingOnline([In, MarshalAs(UnmanagedType.BStr)] string requiredFirmware, [In, MarshalAs(UnmanagedType.BStr)] string firmwareFile, [In] bool forceFirmwareDownload, [In] int commPort, [In] int clientProcessID, [In] bool softMode, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out DAQ_Initialization_State state, [MarshalAs(UnmanagedType.BStr)] out string savedDataContainerFilename, [MarshalAs(UnmanagedType.Interface)] out Interop.BioReader.DAQBioReader ppReader);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartTiltCorrectAutomaticTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartOpticalDriveTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartOpticalPitchTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartLedFocus([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile);

        /// <summary>
        /// Unlike the other Start…Test methods, this one also forwards a command string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void StartGenInstrumentTest([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pDC, [In, MarshalAs(UnmanagedType.BStr)] string dataContainer, [In, MarshalAs(UnmanagedType.BStr)] string packetFile, [In, MarshalAs(UnmanagedType.BStr)] string command);

        /// <summary>
        /// Registers the event sink for an existing handle. Pair each call with UnAdvise so the
        /// server releases its reference to the sink.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void Advice([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents);

        /// <summary>
        /// lngRetVal is passed to the server as it is.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void UserInteractionReply([In] int hConn, [In] int lngRetVal);

        /// <summary>
        /// The get_ and set_ pairs are COM property accessors that take hConn as an index. C#
        /// cannot declare indexed properties, so they appear as plain methods. Keep each pair
        /// adjacent and in this order, because the accessors occupy consecutive interface slots.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_IVCheckEnabled([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_IVCheckEnabled([In] int hConn, [In] bool pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_ChipDetectionEnabled([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_ChipDetectionEnabled([In] int hConn, [In] bool pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_StopRunOnError([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_StopRunOnError([In] int hConn, [In] bool pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_IgnoreAssayType([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_IgnoreAssayType([In] int hConn, [In] bool pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_WritePacketFile([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_WritePacketFile([In] int hConn, [In] bool pVal);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool get_WaitForClientAcknowledgeOnError([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_WaitForClientAcknowledgeOnError([In] int hConn, [In] bool pVal);

        /// <summary>
        /// The timeout is an int with no unit given in the signature, so use the same unit for the
        /// getter and the setter.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int get_TryGoingOnlineTimeout([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void set_TryGoingOnlineTimeout([In] int hConn, [In] int pVal);

        /// <summary>
        /// Returns the options object as a COM interface. SetInstrumentOptions takes it back for
        /// the same hConn.
        /// </summary>
        [return: MarshalAs(UnmanagedType.Interface)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern InstrumentOptions GetInstrumentOptions([In] int hConn);

        /// <summary>
        /// hConn has no In attribute here, but an int passed by value is marshaled in only anyway.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetInstrumentOptions(int hConn, [In, MarshalAs(UnmanagedType.Interface)] InstrumentOptions InstrumentOptions);

        /// <summary>
        /// From here on, the members implement IDAQInstrumentState and IDAQInstrumentMonitor. Their
        /// signatures must stay identical to those interface declarations.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern DAQS_RUN_STATE GetRunState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern DAQ_ACQUIRE_STATE GetDataAcquisitionState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetReadyState([In] int hConn);

        /// <summary>
        /// The error code, level and description are out values. The BStr is freed by the marshaler
        /// after conversion.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern bool GetErrorState([In] int hConn, out int errorCode, out int errorLevel, [MarshalAs(UnmanagedType.BStr)] out string pDescription);

        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern string GetFirmwareVersion([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void GetDetails([In] int hConn, [MarshalAs(UnmanagedType.BStr)] out string company, [MarshalAs(UnmanagedType.BStr)] out string firmwareVers, [MarshalAs(UnmanagedType.BStr)] out string clamShell, [MarshalAs(UnmanagedType.BStr)] out string serialNum, [MarshalAs(UnmanagedType.BStr)] out string instrumentName, [MarshalAs(UnmanagedType.BStr)] out string productId);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ResetRunState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void ResetErrorState([In] int hConn);

        /// <summary>
        /// Returns a handle. alreadyConnected reports whether the server already had a connection.
        /// It is marshaled as VARIANT_BOOL.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern int Open([In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.IChipset pCS, [In] int clientProcessID, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out bool alreadyConnected);

        /// <summary>
        /// Replaces the data container for hConn. It takes ITallalorVespucciDC, not the IChipset
        /// used by the other methods.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        public virtual extern void SetDC([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.TallalorDataContainer.ITallalorVespucciDC pDC);
    }
}
