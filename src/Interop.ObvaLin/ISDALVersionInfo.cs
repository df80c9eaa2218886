/*
 * Declares the dual COM interface that reads changes, the audit trail, the signature log and the
 * system log through an SDALayer instead of a container argument. Initialize is the only member
 * that receives the SDALayer. The four getters take no arguments and receive no data layer of
 * their own.
 */
namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;
    using Interop.SystemDataAccess;


    // Dual interface ISDALVersionInfo

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("B1263E8D-405D-4CAD-84BE-31C78A2B89F4"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FDual)]
    public interface ISDALVersionInfo
    {

        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        void Initialize([In, MarshalAs(UnmanagedType.Interface)] SDALayer pSDAL);

        /// <summary>
        /// Here DispId 1 belongs to Initialize, so GetChanges is 2 and not 1 as it is in
        /// IDCVersionInfo.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChanges();

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetAuditTrail();

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetSignatureLog();

        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetSystemLog();
    }
}
