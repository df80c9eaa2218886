namespace Interop.DataAcqServer
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;

    /// <summary>
    /// InterfaceType is InterfaceIsIUnknown, so calls go through the vtable and not IDispatch.
    /// Declaration order fixes the slot of each method, so members must not be reordered, inserted
    /// or removed.
    /// </summary>
    [ComImport, Guid("C3307EBE-5116-490B-8C52-0937CD0E08CA"), InterfaceType(ComInterfaceType.InterfaceIsIUnknown), TypeLibType(TypeLibTypeFlags.FOleAutomation | TypeLibTypeFlags.FNonExtensible)]
    public interface IDAQInstrumentMonitor
    {
        /// <summary>
        /// Returns the connection handle that SetDC and the hConn parameters of the other
        /// interfaces take.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        int Open([In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IChipset pCS, [In] int clientProcessID, [In, MarshalAs(UnmanagedType.Interface)] IDAQInstrumentControlNotify pEvents, out bool alreadyConnected);

        /// <summary>
        /// The data container is passed as an interface pointer, so the interop layer passes a COM
        /// reference rather than a managed copy.
        /// </summary>
        [MethodImpl(MethodImplOptions.InternalCall, MethodCodeType=MethodCodeType.Runtime)]
        void SetDC([In] int hConn, [In, MarshalAs(UnmanagedType.Interface)] Interop.AgtDataContainer.IAgtVespucciDC pDC);
    }
}
