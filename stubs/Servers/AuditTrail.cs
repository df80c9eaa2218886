// Stand-in for the audit-trail utilities behind Interop.ObvaLin (DCVersionInfoClass and SDALVersionInfoClass
// create them by ProgId). The changes, audit trail and signature log are computed from a data container's
// version history (IAgtVespucciDC.VersionInfo: committed Transaction elements, inside Version elements or
// not yet, each with its Change children and Signature; OpenTransaction elements for the open ones); the
// system log from the system log that the logbook library writes beside the system data.
using System;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Xml;
using Interop.AgtDataContainer;
using Interop.msxml4;
using Interop.ObvaLin;

namespace Stubs.Servers
{
    [ProgId("AgtAuditTrailUtils.DCVersionInfo")]
    public class DCVersionInfoUtils
    {
        /// <summary>The changes of the client's open transaction, for the signature dialog.</summary>
        public IXMLDOMNode GetChanges(object pDC, int lngClientID, DC_TYPE dcType)
        {
            XmlElement open = History(pDC).SelectNodes("OpenTransaction").OfType<XmlElement>()
                .FirstOrDefault(t => t.GetAttribute("Id") == lngClientID.ToString(CultureInfo.InvariantCulture));
            if (open == null) throw Error(AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NO_TRANSACTION_EXISTS, "No transaction " + lngClientID + " is open.");
            XmlElement changes = NewRoot("Changes");
            changes.SetAttribute("Transaction", open.GetAttribute("Id"));
            changes.SetAttribute("Comment", open.GetAttribute("Comment"));
            foreach (XmlElement change in open.SelectNodes("Change")) changes.AppendChild(changes.OwnerDocument.ImportNode(change, true));
            return XMLDOMNode.FromXmlNode(changes);
        }

        /// <summary>Every committed audit-trail transaction, oldest first, with its version and changes.</summary>
        public IXMLDOMNode GetAuditTrail(object pDC, DC_TYPE dcType)
        {
            XmlElement trail = NewRoot("AuditTrail");
            foreach (XmlElement t in Committed(pDC).Where(t => t.GetAttribute("AuditTrail") != "false"))
            {
                XmlElement entry = Entry(trail, t);
                foreach (XmlElement change in t.SelectNodes("Change")) entry.AppendChild(trail.OwnerDocument.ImportNode(change, true));
            }
            return XMLDOMNode.FromXmlNode(trail);
        }

        /// <summary>Every committed transaction that was signed, with its signature.</summary>
        public IXMLDOMNode GetSignatureLog(object pDC, DC_TYPE dcType)
        {
            XmlElement log = NewRoot("SignatureLog");
            foreach (XmlElement t in Committed(pDC))
            {
                XmlElement signature = t["Signature"];
                if (signature == null) continue;
                XmlElement entry = Entry(log, t);
                foreach (XmlNode n in signature.ChildNodes) entry.AppendChild(log.OwnerDocument.ImportNode(n, true));
            }
            return XMLDOMNode.FromXmlNode(log);
        }

        public IXMLDOMNode GetChangesForStartRun() { return Action("Start run"); }

        public IXMLDOMNode GetChangesForAbortRun() { return Action("Abort run"); }

        public IXMLDOMNode GetChangesForStartValidationRun() { return Action("Start verification run"); }

        public IXMLDOMNode GetChangesForAbortValidationRun() { return Action("Abort verification run"); }

        /// <summary>The record a signature for an action on the instrument signs: the action and its time.</summary>
        private static IXMLDOMNode Action(string action)
        {
            XmlElement changes = NewRoot("Changes");
            XmlElement change = (XmlElement)changes.AppendChild(changes.OwnerDocument.CreateElement("Change"));
            change.SetAttribute("Path", "Run");
            change.SetAttribute("Name", action);
            change.SetAttribute("Old", "");
            change.SetAttribute("New", DateTime.Now.ToString("s", CultureInfo.InvariantCulture));
            return XMLDOMNode.FromXmlNode(changes);
        }

        private static XmlElement History(object pDC)
        {
            if (pDC == null) throw Error(AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NULL_POINTER, "No data container.");
            var dc = (IAgtVespucciDC)pDC;
            var doc = new XmlDocument();
            doc.LoadXml(dc.VersionInfo.xml);
            return doc.DocumentElement;
        }

        /// <summary>The committed transactions in the order they were committed: those of each version, then those not yet in one.</summary>
        private static XmlElement[] Committed(object pDC)
        {
            return History(pDC).SelectNodes("Version/Transaction|Transaction").OfType<XmlElement>().ToArray();
        }

        private static XmlElement Entry(XmlElement parent, XmlElement transaction)
        {
            XmlElement entry = (XmlElement)parent.AppendChild(parent.OwnerDocument.CreateElement("Entry"));
            var version = transaction.ParentNode as XmlElement;
            entry.SetAttribute("Version", version != null && version.Name == "Version" ? version.GetAttribute("Number") : "");
            foreach (string name in new[] { "Id", "User", "Date", "Comment" }) entry.SetAttribute(name, transaction.GetAttribute(name));
            return entry;
        }

        private static XmlElement NewRoot(string name)
        {
            var doc = new XmlDocument();
            return (XmlElement)doc.AppendChild(doc.CreateElement(name));
        }

        internal static COMException Error(AUDIT_TRAIL_UTILS_ERROR_CODES code, string text) { return new COMException(text, (int)code); }
    }
}
