/*
 * Implements ISDALVersionInfo as a creatable COM class by forwarding every call to the m_utils
 * member. Initialize hands the SDALayer to m_utils, and the getters then call m_utils with nothing
 * else. Any SDALayer the getters see therefore reaches them only through an earlier Initialize
 * call on the same m_utils. Results are cast to IXMLDOMNode.
 */
namespace Interop.ObvaLin
{
    using System;
    using System.Runtime.CompilerServices;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Interop.msxml4;
    using Interop.SystemDataAccess;


    // CoClass SDALVersionInfoClass
    [Guid("9CF5E11F-7CB6-4952-9B03-B9D5CB8F8C12"), TypeLibType(TypeLibTypeFlags.FCanCreate), ClassInterface(ClassInterfaceType.None)]
    public partial class SDALVersionInfoClass : SDALVersionInfo, ISDALVersionInfo
    {
        [DispId(1)]
        public virtual void Initialize([In, MarshalAs(UnmanagedType.Interface)] SDALayer pSDAL) { m_utils.Initialize(pSDAL); }

        /// <summary>
        /// A result that is not an IXMLDOMNode makes the cast throw InvalidCastException, while a
        /// null result comes back as null.
        /// </summary>
        [DispId(2)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetChanges() { return (IXMLDOMNode)m_utils.GetChanges(); }

        [DispId(3)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetAuditTrail() { return (IXMLDOMNode)m_utils.GetAuditTrail(); }

        [DispId(4)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetSignatureLog() { return (IXMLDOMNode)m_utils.GetSignatureLog(); }

        [DispId(5)]
        [return: MarshalAs(UnmanagedType.Interface)]
        public virtual IXMLDOMNode GetSystemLog() { return (IXMLDOMNode)m_utils.GetSystemLog(); }
    }
}
