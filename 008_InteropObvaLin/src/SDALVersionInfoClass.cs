namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;
    using Interop.SystemDataAccess;


    // CoClass SDALVersionInfoClass
    [ComImport, Guid("9CF5E11F-7CB6-4952-9B03-B9D5CB8F8C12"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public class SDALVersionInfoClass : SDALVersionInfo, ISDALVersionInfo
    {
        /// <summary>
        /// DispIds and signatures must mirror ISDALVersionInfo, because calls reach the COM object
        /// through that interface.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        public virtual extern void Initialize([In, MarshalAs(UnmanagedType.Interface)] SDALayer pSDAL);

        /// <summary>
        /// The getters take no layer argument, so they depend on Initialize having been called on
        /// this same instance.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChanges();

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetAuditTrail();

        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetSignatureLog();

        /// <summary>
        /// Returned nodes are MSXML 4 interface pointers; the caller holds the reference count
        /// through the runtime callable wrapper.
        /// </summary>
        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetSystemLog();
    }
}
