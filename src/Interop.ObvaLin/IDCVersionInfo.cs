/*
 * Declares the dual COM interface through which callers ask for a data container's changes, audit
 * trail and signature log, plus change sets for starting and aborting runs and validation runs.
 * Each method is bound to a fixed DispId from 1 to 7, which late-bound callers use in place of the
 * vtable. DCVersionInfoClass uses the same ids, so renumbering one side alone breaks dispatch
 * calls.
 */
namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;


    // Dual interface IDCVersionInfo

    [ComImport, InterfaceType(ComInterfaceType.InterfaceIsDual), Guid("916A43D6-5313-437B-B5E7-DD8A111B2952"), TypeLibType(TypeLibTypeFlags.FDispatchable | TypeLibTypeFlags.FNonExtensible | TypeLibTypeFlags.FDual)]
    public interface IDCVersionInfo
    {

        /// <summary>
        /// A call that omits dcType gets DC_TYPE_VESPUCCI_DC, the value 0, and pDC is marshalled as
        /// an IDispatch pointer.
        /// </summary>
        [DispId(1)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChanges([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] int lngClientID, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        [DispId(2)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetAuditTrail([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        [DispId(3)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetSignatureLog([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC);

        /// <summary>
        /// Unlike DispIds 1 to 3, these four take no container, and each result comes back as an
        /// IXMLDOMNode interface pointer.
        /// </summary>
        [DispId(4)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChangesForStartRun();

        [DispId(5)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChangesForAbortRun();

        [DispId(6)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChangesForStartValidationRun();

        [DispId(7)]
        [MethodImpl(MethodImplOptions.InternalCall)]
        [return: MarshalAs(UnmanagedType.Interface)]
        IXMLDOMNode GetChangesForAbortValidationRun();
    }
}
