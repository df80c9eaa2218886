/*
 * Exposes the container queries of IDCVersionInfo as a creatable COM class, passing each call
 * unchanged to the m_utils member and casting what it returns to IXMLDOMNode. The first three
 * calls take the container as an IDispatch object plus a DC_TYPE that falls back to
 * DC_TYPE_VESPUCCI_DC, the value 0, when a caller leaves it out. The last four take no arguments.
 */
namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;


    // CoClass DCVersionInfoClass
    [Guid("9BFF88E4-FA10-4A2B-931B-C1216BF0410D"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public partial class DCVersionInfoClass : DCVersionInfo, IDCVersionInfo
    {
        /// <summary>
        /// lngClientID is passed through as is. A result that is not an IXMLDOMNode makes the cast
        /// throw InvalidCastException, while a null result comes back as null.
        /// </summary>
        [DispId(1)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChanges([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] int lngClientID, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC) { return (IXMLDOMNode)m_utils.GetChanges(pDC, lngClientID, dcType); }

        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetAuditTrail([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC) { return (IXMLDOMNode)m_utils.GetAuditTrail(pDC, dcType); }

        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetSignatureLog([In, MarshalAs(UnmanagedType.IDispatch)] object pDC, [In] DC_TYPE dcType = DC_TYPE.DC_TYPE_VESPUCCI_DC) { return (IXMLDOMNode)m_utils.GetSignatureLog(pDC, dcType); }

        /// <summary>
        /// The four parameterless calls carry no container, so their result depends only on
        /// m_utils.
        /// </summary>
        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChangesForStartRun() { return (IXMLDOMNode)m_utils.GetChangesForStartRun(); }

        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChangesForAbortRun() { return (IXMLDOMNode)m_utils.GetChangesForAbortRun(); }

        [DispId(6)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChangesForStartValidationRun() { return (IXMLDOMNode)m_utils.GetChangesForStartValidationRun(); }

        [DispId(7)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChangesForAbortValidationRun() { return (IXMLDOMNode)m_utils.GetChangesForAbortValidationRun(); }
    }
}
