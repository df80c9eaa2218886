// Stand-in for the data access type library (Interop.AgtDataAccess), the data manager's file preview
// (Interop.AgtDataManager.AgtDataAccess) and the preview renderer (Interop.AgtDCPreview).
// The data container stand-in implements IDCDataElement / IDCStorage / IAgtDataAccess on its own objects.
using System;
using System.IO;
using System.IO.Compression;
using System.Text;
using System.Xml;

namespace Interop.AgtDataAccess
{
    /// <summary>How a container file is written (the registry's DataFileFormat "binary" or "xml").</summary>
    public enum DM_COMPRESSION_TECHNIQUES
    {
        AGT_COMP_DONT_CHANGE = -1,
        DM_COMPRESSION_NONE = 0,
        DM_COMPRESSION_BINARY = 1,
    }

    /// <summary>An element of a container; XMLDOMNode is its msxml4 node (Interop.msxml4.IXMLDOMNode).</summary>
    public interface IDCDataElement
    {
        object XMLDOMNode { get; }
    }

    /// <summary>A stored part of a container, such as a chip set's log book.</summary>
    public interface IDCStorage : IDCDataElement
    {
    }

    /// <summary>Reads container values by access string and previews container files.</summary>
    public interface IAgtDataAccess
    {
        object Get(string accessString);
        string Preview(string fileName);
    }

    /// <summary>Schema information of a container element.</summary>
    public interface IDCSchemaElement
    {
        IDCPropertyInfo DCPropertyInfo(string name);
    }

    public interface IDCPropertyInfo
    {
        /// <summary>The property's enumeration: value (as text) to display name.</summary>
        System.Collections.IDictionary Enumerations { get; }
    }

    /// <summary>Reads a container file's XML, gzip-compressed ("binary") or plain.</summary>
    public static class DCFile
    {
        public static string ReadXml(string fileName)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            if (bytes.Length > 2 && bytes[0] == 0x1f && bytes[1] == 0x8b)
            {
                using (var gz = new GZipStream(new MemoryStream(bytes), CompressionMode.Decompress))
                using (var reader = new StreamReader(gz, Encoding.UTF8))
                    return reader.ReadToEnd();
            }
            using (var reader = new StreamReader(new MemoryStream(bytes), Encoding.UTF8, true))
                return reader.ReadToEnd();
        }
    }
}

namespace Interop.AgtDataManager
{
    /// <summary>Previews a data or assay file: its XML, or "" when the file is not a readable container.</summary>
    public class AgtDataAccess : Interop.AgtDataAccess.IAgtDataAccess
    {
        public string Preview(string fileName)
        {
            try
            {
                string xml = Interop.AgtDataAccess.DCFile.ReadXml(fileName);
                new XmlDocument().LoadXml(xml);
                return xml;
            }
            catch (Exception)
            {
                return "";
            }
        }

        public object Get(string accessString)
        {
            throw new NotSupportedException("A file preview has no open container to read " + accessString + " from.");
        }
    }
}

namespace Interop.AgtDCPreview
{
    /// <summary>Which parts of a container a preview shows.</summary>
    [Flags]
    public enum PreviewInfo
    {
        preDataBlocks = 1,
        preNotes = 2,
        preMethod = 4,
        preAudit = 8,
        agtEntireDocument = preDataBlocks | preNotes | preMethod,
    }

    /// <summary>Renders a container's preview XML as an HTML fragment, one section per top-level element.</summary>
    public class CDCPreview
    {
        private const int MaxRowsPerSection = 40;

        public string HTMLPreview(string previewXml, PreviewInfo info)
        {
            if (string.IsNullOrEmpty(previewXml)) return "<p>Preview not available.</p>";
            var doc = new XmlDocument();
            try { doc.LoadXml(previewXml); }
            catch (XmlException) { return "<p>Preview not available.</p>"; }

            var html = new StringBuilder();
            XmlElement root = doc.DocumentElement;
            html.Append("<h2>").Append(Encode(root.Name)).Append("</h2>");
            AppendRows(html, root, false);
            foreach (XmlNode section in root.ChildNodes)
            {
                if (!(section is XmlElement) || (Part(section.Name) & info) == 0) continue;
                html.Append("<h3>").Append(Encode(section.Name)).Append("</h3>");
                AppendRows(html, section, true);
            }
            return html.ToString();
        }

        private static PreviewInfo Part(string name)
        {
            string n = name.ToLowerInvariant();
            if (n.Contains("note") || n.Contains("comment")) return PreviewInfo.preNotes;
            if (n.Contains("version") || n.Contains("audit") || n.Contains("signature") || n.Contains("transaction"))
                return PreviewInfo.preAudit;
            if (n.Contains("method") || n.Contains("assay") || n.Contains("setpoint")) return PreviewInfo.preMethod;
            return PreviewInfo.preDataBlocks;
        }

        // A table of the element's attributes and, when deep, the text values below it (path, value).
        private static void AppendRows(StringBuilder html, XmlNode element, bool deep)
        {
            html.Append("<table>");
            int rows = 0;
            foreach (XmlAttribute a in element.Attributes)
                Row(html, a.Name, a.Value, ref rows);
            if (deep) AppendLeaves(html, element, "", ref rows);
            html.Append("</table>");
        }

        private static void AppendLeaves(StringBuilder html, XmlNode node, string path, ref int rows)
        {
            foreach (XmlNode child in node.ChildNodes)
            {
                if (rows >= MaxRowsPerSection) return;
                if (!(child is XmlElement)) continue;
                string p = path.Length == 0 ? child.Name : path + "/" + child.Name;
                foreach (XmlAttribute a in child.Attributes) Row(html, p + "@" + a.Name, a.Value, ref rows);
                if (child.ChildNodes.Count == 1 && child.FirstChild is XmlText) Row(html, p, child.InnerText, ref rows);
                else AppendLeaves(html, child, p, ref rows);
            }
        }

        private static void Row(StringBuilder html, string name, string value, ref int rows)
        {
            if (rows++ >= MaxRowsPerSection) return;
            html.Append("<tr><td>").Append(Encode(name)).Append("</td><td>").Append(Encode(value)).Append("</td></tr>");
        }

        internal static string Encode(string s)
        {
            return System.Net.WebUtility.HtmlEncode(s ?? "");
        }
    }
}
