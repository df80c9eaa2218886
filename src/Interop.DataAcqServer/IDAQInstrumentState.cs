/*
 * Declares the COM state queries and resets for an instrument connection, each keyed by an int
 * handle hConn. The methods are marked InternalCall with a Runtime code type, so the CLR supplies
 * their bodies and routes calls to the COM object. InstrumentControlClass implements the same
 * members by forwarding to its server.
 */
namespace Interop.DataAcqServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// InterfaceType is IUnknown-only, so declaration order decides the vtable slots. Keep it in
    /// step with the matching members of InstrumentControlClass.
    /// </summary>
    [ComImport, Guid("9EF933BE-9A6F-11D6-B708-0008020FAA7E"), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FNonExtensible), InterfaceType(ComInterfaceType.InterfaceIsIUnknown)]
    public interface IDAQInstrumentState
    {
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        DAQS_RUN_STATE GetRunState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        DAQ_ACQUIRE_STATE GetDataAcquisitionState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetReadyState([In] int hConn);

        /// <summary>
        /// Returns a bool and also fills errorCode, errorLevel and a BSTR description, which the
        /// marshaller converts to a managed string.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        bool GetErrorState([In] int hConn, out int errorCode, out int errorLevel, [MarshalAs(UnmanagedType.BStr)] out string pDescription);

        /// <summary>
        /// The marshaller converts the BSTR return value to a managed string.
        /// </summary>
        [return: MarshalAs(UnmanagedType.BStr)]
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        string GetFirmwareVersion([In] int hConn);

        /// <summary>
        /// All six outputs are BSTRs in a fixed order. They share one type, so a reordered
        /// declaration would still compile but would shift values between outputs.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void GetDetails([In] int hConn, [MarshalAs(UnmanagedType.BStr)] out string company, [MarshalAs(UnmanagedType.BStr)] out string firmwareVers, [MarshalAs(UnmanagedType.BStr)] out string clamShell, [MarshalAs(UnmanagedType.BStr)] out string serialNum, [MarshalAs(UnmanagedType.BStr)] out string instrumentName, [MarshalAs(UnmanagedType.BStr)] out string productId);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ResetRunState([In] int hConn);

        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void ResetErrorState([In] int hConn);
    }
}
