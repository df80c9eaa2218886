// Stand-in for the SDAL part of the audit-trail utilities behind Interop.ObvaLin (SDALVersionInfoClass):
// the system log as the logbook XML that the Instrument context filters, read from the system log file
// that the logbook library writes (one tab-separated line an event) in the system data's folder. The
// system data layer here keeps no transactions, so it has no changes, audit trail or signatures.
using System;
using System.IO;
using System.Runtime.InteropServices;
using System.Xml;
using Interop.msxml4;
using Interop.ObvaLin;
using Interop.SystemDataAccess;

namespace Stubs.Servers
{
    [ProgId("AgtAuditTrailUtils.SDALVersionInfo")]
    public class SDALVersionInfoUtils
    {
        private const string LogNamespace = "http://www.agilent.com/SharedComponents/SCAppServices/AgileLog";
        private SDALayer sdal;

        public void Initialize(SDALayer pSDAL) { sdal = pSDAL; }

        public IXMLDOMNode GetChanges()
        {
            Check();
            throw DCVersionInfoUtils.Error(AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NO_CHANGES_IN_SDAL, "The system data has no changes.");
        }

        public IXMLDOMNode GetAuditTrail() { Check(); return Empty("AuditTrail"); }

        public IXMLDOMNode GetSignatureLog() { Check(); return Empty("SignatureLog"); }

        /// <summary>AgileLogbook/Events/Event, each with its Column elements (id 1 the time ... 9 the description).</summary>
        public IXMLDOMNode GetSystemLog()
        {
            Check();
            var doc = new XmlDocument();
            XmlElement root = (XmlElement)doc.AppendChild(doc.CreateElement("agl", "AgileLogbook", LogNamespace));
            XmlElement events = (XmlElement)root.AppendChild(doc.CreateElement("Events"));
            string file = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(sdal.FileName)), "SystemLog.txt");
            if (File.Exists(file))
            {
                foreach (string line in File.ReadAllLines(file))
                {
                    XmlElement e = (XmlElement)events.AppendChild(doc.CreateElement("Event"));
                    string[] fields = line.Split('\t');
                    for (int i = 0; i < fields.Length; i++)
                    {
                        XmlElement column = (XmlElement)e.AppendChild(doc.CreateElement("Column"));
                        column.SetAttribute("id", (i + 1).ToString());
                        column.InnerText = fields[i];
                    }
                }
            }
            return XMLDOMNode.FromXmlNode(doc.DocumentElement);
        }

        private void Check()
        {
            if (sdal == null) throw DCVersionInfoUtils.Error(AUDIT_TRAIL_UTILS_ERROR_CODES.ERR_AUDIT_TRAIL_UTILS_NOT_INITIALIZED_WITH_SDAL, "Initialize was not called.");
        }

        private static IXMLDOMNode Empty(string name)
        {
            var doc = new XmlDocument();
            return XMLDOMNode.FromXmlNode(doc.AppendChild(doc.CreateElement(name)));
        }
    }
}
