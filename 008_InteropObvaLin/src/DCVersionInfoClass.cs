namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;


    // CoClass DCVersionInfoClass
    [ComImport, Guid("9BFF88E4-FA10-4A2B-931B-C1216BF0410D"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public class DCVersionInfoClass : DCVersionInfo, IDCVersionInfo
    {
        /// <summary>
        /// DispIds must match IDCVersionInfo, because late-bound callers dispatch by id. The dcType
        /// default of 0 is inserted by the calling C# compiler, not by the COM object.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChanges([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] int lngClientID, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        /// <summary>
        /// pDC is marshalled as IDispatch, so the passed object must expose that interface.
        /// </summary>
        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetAuditTrail([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetSignatureLog([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        /// <summary>
        /// The four run-related queries take no container or type; they return whatever the COM
        /// object builds on its own.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChangesForStartRun();

        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChangesForAbortRun();

        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChangesForStartValidationRun();

        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual extern IXMLDOMNode GetChangesForAbortValidationRun();
    }
}
