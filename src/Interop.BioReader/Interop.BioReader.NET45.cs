/*
 * Declares managed bindings for two COM interfaces and a set of event-handler delegates, so .NET
 * code can drive a native component through COM interop. Both interfaces are ComImport and
 * IUnknown-based, so the runtime dispatches each call by vtable slot after IUnknown's three
 * methods. That makes the order of the method declarations, not their names, the contract with the
 * native side. IDAQReplayPackets takes an IMalloc from the caller in each of its four data
 * methods, which ties the two interfaces together. The delegates are marked ComVisible(false) and
 * only describe handler signatures: many pass a single new value or a previous/new pair.
 * CanHandleNewPacketReceived returns its answer through an out bool that every handler must
 * assign, and with several handlers attached only the last one's value survives; NewPacketReceived
 * passes a packet as a byte reference with its length in dwLength.
 */
namespace Interop.BioReader {
    
    
    /// <summary>
    /// IDAQReplayPackets Interface
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    [System.Runtime.InteropServices.ComConversionLossAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("D098FE50-C6B6-11D6-8AEE-0050DA2EBF46")]
    public interface IDAQReplayPackets {
        
        /// <summary>
        /// Without PreserveSig, the runtime treats the native method as returning an HRESULT and
        /// throws a managed exception when it fails, and this holds for every member of this
        /// interface. fileName is marshaled as a BSTR, so a null string arrives on the native side
        /// as a null BSTR.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void StartPacketFile(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)]
                        string fileName);
        
        /// <summary>
        /// The sbyte result is the native method's trailing out/retval value, not its HRESULT,
        /// which the runtime has already checked. bufSize goes in by value, so nothing the
        /// component does with it comes back to the caller.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        sbyte ReplayPacketFile(
                        [System.Runtime.InteropServices.InAttribute()]
                        int bufSize);
        
        /// <summary>
        /// pAlloc is passed as a COM interface pointer: a managed IMalloc implementation is handed
        /// over through a COM callable wrapper, and a runtime-callable wrapper is unwrapped to its
        /// native pointer. A failing HRESULT throws before the call returns, so pdwLength should be
        /// read only after a normal return.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ReplayRawData(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
                        IMalloc pAlloc, 
                        out uint pdwLength, 
                        [System.Runtime.InteropServices.OutAttribute()]
                        System.IntPtr ppData);
        
        /// <summary>
        /// Same signature and marshaling as ReplayRawData, and only the vtable slot differs.
        /// Swapping the declarations of these four methods would silently call the wrong native
        /// routine without any type or compile error, because the runtime binds by position.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ReplayPressureData(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
                        IMalloc pAlloc, 
                        out uint pdwLength, 
                        [System.Runtime.InteropServices.OutAttribute()]
                        System.IntPtr ppData);
        
        /// <summary>
        /// Identical shape again. A caller passing null for pAlloc sends a null interface pointer,
        /// and whatever the component does with it is decided on the native side, not here.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ReplayTemperatureData(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
                        IMalloc pAlloc, 
                        out uint pdwLength, 
                        [System.Runtime.InteropServices.OutAttribute()]
                        System.IntPtr ppData);
        
        /// <summary>
        /// Last of the four data methods with the shared allocator, length and data shape. Like the
        /// others it has no managed return value, because the HRESULT is consumed by the runtime
        /// and turned into an exception on failure.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void ReplayElectricalData(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)]
                        IMalloc pAlloc, 
                        out uint pdwLength, 
                        [System.Runtime.InteropServices.OutAttribute()]
                        System.IntPtr ppData);
        
        /// <summary>
        /// Takes no arguments and returns nothing managed, though a failing HRESULT still throws.
        /// It occupies the final slot of this interface, so every declaration above it must keep
        /// its position for the slots to line up with the native object.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void EndPacketFile();
    }
    
    /// <summary>
    /// IMalloc Interface
    /// </summary>
    [System.Runtime.InteropServices.ComImportAttribute()]
    [System.Runtime.InteropServices.GuidAttribute("00000002-0000-0000-C000-000000000046")]
    [System.Runtime.InteropServices.InterfaceTypeAttribute(System.Runtime.InteropServices.ComInterfaceType.InterfaceIsIUnknown)]
    public interface IMalloc {
        
        /// <summary>
        /// PreserveSig on every IMalloc member means the native return value comes back unchanged
        /// and no exception is raised. Under the standard IMalloc contract a zero IntPtr means the
        /// allocation failed, so callers must test the result before using it. cb is the number of
        /// bytes requested.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        System.IntPtr Alloc(
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.ComAliasNameAttribute("Interop.BioReader.ULONG_PTR")]
                        uint cb);
        
        /// <summary>
        /// Under the standard IMalloc contract, a zero pv makes this behave like Alloc, and a zero
        /// cb frees pv and returns zero. On failure it returns zero and leaves the original block
        /// valid, so overwriting the only copy of pv with the result would lose that block.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        System.IntPtr Realloc(
                        [System.Runtime.InteropServices.InAttribute()]
                        System.IntPtr pv, 
                        [System.Runtime.InteropServices.InAttribute()]
                        [System.Runtime.InteropServices.ComAliasNameAttribute("Interop.BioReader.ULONG_PTR")]
                        uint cb);
        
        /// <summary>
        /// Returns nothing, so a failure cannot be reported to the caller. pv must come from this
        /// same allocator, and the standard contract accepts a zero pv as a no-op.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void Free(
                        [System.Runtime.InteropServices.InAttribute()]
                        System.IntPtr pv);
        
        /// <summary>
        /// Returns the size in bytes of the block at pv. By the standard contract this can exceed
        /// the cb originally requested, since the allocator may round up, so it should not be used
        /// to recover the requested length.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        [return: System.Runtime.InteropServices.ComAliasNameAttribute("Interop.BioReader.ULONG_PTR")]
        uint GetSize(
                        [System.Runtime.InteropServices.InAttribute()]
                        System.IntPtr pv);
        
        /// <summary>
        /// By the standard contract this returns 1 when this allocator owns pv, 0 when it does not,
        /// and -1 when it cannot tell. A zero pv yields -1, which makes this a way to check
        /// ownership before calling Free.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        int DidAlloc(System.IntPtr pv);
        
        /// <summary>
        /// Asks the allocator to return unused heap memory to the system. It takes no arguments and
        /// reports nothing, and blocks that are still allocated remain valid afterwards.
        /// </summary>
        [System.Runtime.CompilerServices.MethodImplAttribute(System.Runtime.CompilerServices.MethodImplOptions.PreserveSig | System.Runtime.CompilerServices.MethodImplOptions.InternalCall, MethodCodeType=System.Runtime.CompilerServices.MethodCodeType.Runtime)]
        void HeapMinimize();
    }
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler(out bool value);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler(
        [System.Runtime.InteropServices.InAttribute()] int prevVal, 
        [System.Runtime.InteropServices.InAttribute()] int newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_DownloadScriptProgressEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_DownloadScriptProgressEventHandler(
        [System.Runtime.InteropServices.InAttribute()] int value, 
        [System.Runtime.InteropServices.InAttribute()] int maxVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler();
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newValue);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_NewPacketReceivedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_NewPacketReceivedEventHandler(
        [System.Runtime.InteropServices.InAttribute()] ref byte pPacket, 
        [System.Runtime.InteropServices.InAttribute()] uint dwLength);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_NoStartStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_NoStartStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler(
        [System.Runtime.InteropServices.InAttribute()] int prevVal, 
        [System.Runtime.InteropServices.InAttribute()] int newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_ProgressTaskEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_ProgressTaskEventHandler(
        [System.Runtime.InteropServices.InAttribute()] DAQ_ProgressTaskIds TaskID, 
        [System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.BStr)] string Description, 
        [System.Runtime.InteropServices.InAttribute()] int minVal, 
        [System.Runtime.InteropServices.InAttribute()] int maxVal, 
        [System.Runtime.InteropServices.InAttribute()] int actVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newVal);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_StatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_StatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] [System.Runtime.InteropServices.MarshalAsAttribute(System.Runtime.InteropServices.UnmanagedType.Interface)] IDAQReaderStatus pStatus);
    
    /// <summary>
    /// Delegate _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler
    /// </summary>    
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler([System.Runtime.InteropServices.InAttribute()] bool newValue);
}
