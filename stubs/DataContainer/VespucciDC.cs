// Stand-in for the data container object (IAgtVespucciDC): one chip data or assay file held as an XML
// document. Open and Save read and write the file (plain XML, or gzip-compressed when the compression
// technique is binary). Every change is logged in the innermost open transaction; CommitTransaction
// writes the transaction (user, time, comment, each change with its old and new value, the signature)
// into the file's VersionInfo, RollbackTransaction undoes its changes, CreateVersion closes the
// committed transactions into a numbered version.
using System;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml;
using Interop.AgtDataAccess;
using Interop.AgtDataContainer;
using Interop.msxml4;

namespace Agilent.Bioanalyzer.DataContainer
{
    public partial class VespucciDC : IAgtVespucciDC, IAgtDataAccess
    {
        private sealed class Change
        {
            internal XmlElement Element;
            internal string Name, Old, New;
            internal XmlNode Parent, Next;
            internal bool Inserted, Removed;
        }

        private sealed class Transaction
        {
            internal int Id;
            internal bool AuditTrail;
            internal string Comment = "";
            internal readonly List<Change> Changes = new List<Change>();
        }

        private XmlDocument xml;
        private readonly Dictionary<XmlElement, DCNode> wrappers = new Dictionary<XmlElement, DCNode>();
        private readonly List<Transaction> open = new List<Transaction>();
        private bool externallyModified;

        public string FileName { get; private set; }
        public bool IsReadOnly { get; private set; }
        internal string CurrentUser = Environment.UserName;
        public string DefaultSavePath { get; set; }
        public DM_COMPRESSION_TECHNIQUES CompressionTechnique { get; set; }

        // ---- storage ----

        internal T Wrap<T>(XmlElement e) where T : DCNode, new()
        {
            DCNode node;
            if (!wrappers.TryGetValue(e, out node) || !(node is T))
            {
                node = new T();
                node.Bind(this, e);
                wrappers[e] = node;
            }
            return (T)node;
        }

        /// <summary>The named child element; a missing one is created (a copy of the template when given), unlogged.</summary>
        internal XmlElement ChildElement(XmlElement parent, string name, Func<XmlElement> template)
        {
            foreach (XmlNode n in parent.ChildNodes)
                if (n.NodeType == XmlNodeType.Element && n.Name == name) return (XmlElement)n;
            XmlElement source = template == null ? null : template();
            XmlElement child = source != null ? (XmlElement)source.CloneNode(true) : parent.OwnerDocument.CreateElement(name);
            parent.AppendChild(child);
            return child;
        }

        internal void SetAttribute(XmlElement e, string name, string text)
        {
            string old = e.HasAttribute(name) ? e.GetAttribute(name) : null;
            if (old == text) return;
            if (text == null) e.RemoveAttribute(name);
            else e.SetAttribute(name, text);
            Log(new Change { Element = e, Name = name, Old = old, New = text });
            Changed(e, name, old);
        }

        internal void Insert(XmlElement parent, XmlElement child)
        {
            parent.AppendChild(child);
            Log(new Change { Element = child, Parent = parent, Inserted = true });
        }

        internal void Remove(XmlElement child)
        {
            XmlNode parent = child.ParentNode, next = child.NextSibling;
            parent.RemoveChild(child);
            Log(new Change { Element = child, Parent = parent, Next = next, Removed = true });
        }

        private void Log(Change change)
        {
            if (open.Count > 0) open[open.Count - 1].Changes.Add(change);
        }

        private XmlElement Root
        {
            get { return xml == null ? null : xml.DocumentElement; }
        }

        private XmlElement VersionElement
        {
            get { return ChildElement(Root, "VersionInfo", null); }
        }

        /// <summary>A hash of the document without its Checksum attribute and layout whitespace.</summary>
        private string Checksum()
        {
            var root = (XmlElement)Root.CloneNode(true);
            root.RemoveAttribute("Checksum");
            foreach (XmlNode n in root.SelectNodes("descendant::node()").Cast<XmlNode>().ToList())
                if (n.NodeType == XmlNodeType.Whitespace || n.NodeType == XmlNodeType.SignificantWhitespace
                    || (n.NodeType == XmlNodeType.Text && n.Value.Trim().Length == 0))
                    n.ParentNode.RemoveChild(n);
            using (var sha = System.Security.Cryptography.SHA256.Create())
                return Convert.ToBase64String(sha.ComputeHash(Encoding.UTF8.GetBytes(root.OuterXml)));
        }

        // ---- IAgtVespucciDC ----

        public Chipset Chipset
        {
            get { return Root == null ? null : Wrap<Chipset>(ChildElement(Root, "Chipset", null)); }
        }

        public virtual void Open(string fileName, bool readOnly = false, int version = -1)
        {
            var doc = new XmlDocument();
            doc.LoadXml(DCFile.ReadXml(fileName));
            byte[] head = new byte[2];
            using (var s = System.IO.File.OpenRead(fileName)) s.Read(head, 0, 2);
            xml = doc;
            wrappers.Clear();
            open.Clear();
            externallyModified = Root.HasAttribute("Checksum") && Root.GetAttribute("Checksum") != Checksum();
            FileName = fileName;
            IsReadOnly = readOnly;
            CompressionTechnique = head[0] == 0x1f && head[1] == 0x8b
                ? DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY : DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_NONE;
        }

        public void Close()
        {
            xml = null;
            wrappers.Clear();
            open.Clear();
            externallyModified = false;
            FileName = null;
        }

        /// <summary>Writes the container to the file ("" = the file it was opened from or last saved to).</summary>
        public void Save(string fileName = "")
        {
            if (string.IsNullOrEmpty(fileName)) fileName = FileName;
            if (string.IsNullOrEmpty(fileName)) throw new InvalidOperationException("The data container has no file name.");
            if (IsReadOnly && fileName == FileName) throw new InvalidOperationException(fileName + " is opened read-only.");
            string dir = Path.GetDirectoryName(Path.GetFullPath(fileName));
            Directory.CreateDirectory(dir);
            Root.SetAttribute("Checksum", Checksum());
            using (Stream file = System.IO.File.Create(fileName))
            using (Stream target = CompressionTechnique == DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
                       ? new GZipStream(file, CompressionMode.Compress) : file)
            using (var writer = XmlWriter.Create(target, new XmlWriterSettings { Indent = true, Encoding = new UTF8Encoding(false) }))
                xml.Save(writer);
            FileName = fileName;
            IsReadOnly = false;
            externallyModified = false;
        }

        /// <summary>True when the opened file was changed outside the data container (its checksum does not fit).</summary>
        public bool IsFileModified
        {
            get { return externallyModified; }
        }

        // ---- transactions and versions ----

        public void BeginTransaction(int transactionId, bool isAuditTrail = true)
        {
            if (!TransactionStarted(transactionId)) open.Add(new Transaction { Id = transactionId, AuditTrail = isAuditTrail });
        }

        public bool TransactionStarted(int transactionId)
        {
            return open.Any(t => t.Id == transactionId);
        }

        public int GetNumOfChangesInTransaction(int transactionId)
        {
            Transaction t = open.FirstOrDefault(x => x.Id == transactionId);
            return t == null ? 0 : t.Changes.Count;
        }

        /// <summary>Records the transaction, with the signature node if one is given, in the file's version history.</summary>
        public void CommitTransaction(int transactionId, object signature = null)
        {
            Transaction t = open.FirstOrDefault(x => x.Id == transactionId);
            if (t == null) return;
            open.Remove(t);
            var node = signature as XMLDOMNode;
            if (t.Changes.Count == 0 && node == null) return;
            XmlElement record = Describe(t, "Transaction");
            record.SetAttribute("User", CurrentUser);
            record.SetAttribute("Date", DateTime.Now.ToString("s", CultureInfo.InvariantCulture));
            if (node != null)
            {
                XmlElement sig = xml.CreateElement("Signature");
                XmlNode source = node.Node is XmlDocument ? ((XmlDocument)node.Node).DocumentElement : node.Node;
                if (source != null) sig.AppendChild(xml.ImportNode(source, true));
                record.AppendChild(sig);
            }
            VersionElement.AppendChild(record);
        }

        /// <summary>Undoes the transaction's changes (the signature of the rollback is not kept).</summary>
        public void RollbackTransaction(int transactionId, object signature = null)
        {
            Transaction t = open.FirstOrDefault(x => x.Id == transactionId);
            if (t == null) return;
            open.Remove(t);
            for (int i = t.Changes.Count - 1; i >= 0; i--)
            {
                Change c = t.Changes[i];
                if (c.Inserted) c.Parent.RemoveChild(c.Element);
                else if (c.Removed) c.Parent.InsertBefore(c.Element, c.Next != null && c.Next.ParentNode == c.Parent ? c.Next : null);
                else if (c.Old == null) c.Element.RemoveAttribute(c.Name);
                else c.Element.SetAttribute(c.Name, c.Old);
            }
        }

        /// <summary>Forgets the open transactions; their changes stay in the data.</summary>
        public void PurgeTransactions()
        {
            open.Clear();
        }

        public void BeginCommentBlock(int transactionId, string comment)
        {
            Transaction t = open.LastOrDefault(x => x.Id == transactionId) ?? open.LastOrDefault();
            if (t != null) t.Comment = comment;
        }

        public void EndCommentBlock(int transactionId)
        {
            Transaction t = open.LastOrDefault(x => x.Id == transactionId) ?? open.LastOrDefault();
            if (t != null) t.Comment = "";
        }

        public int LastVersion
        {
            get { return Root == null ? 0 : VersionElement.ChildNodes.OfType<XmlElement>().Where(e => e.Name == "Version").Select(e => int.Parse(e.GetAttribute("Number"), CultureInfo.InvariantCulture)).DefaultIfEmpty(0).Max(); }
        }

        /// <summary>The version shown: the data held is always that of the last version.</summary>
        public int Version
        {
            get { return LastVersion; }
        }

        /// <summary>Closes the committed transactions into a new numbered version.</summary>
        public void CreateVersion(string comment = "")
        {
            XmlElement versions = VersionElement;
            XmlElement version = xml.CreateElement("Version");
            version.SetAttribute("Number", (LastVersion + 1).ToString(CultureInfo.InvariantCulture));
            version.SetAttribute("User", CurrentUser);
            version.SetAttribute("Date", DateTime.Now.ToString("s", CultureInfo.InvariantCulture));
            version.SetAttribute("Comment", comment ?? "");
            foreach (XmlElement t in versions.ChildNodes.OfType<XmlElement>().Where(e => e.Name == "Transaction").ToList())
                version.AppendChild(t);
            versions.AppendChild(version);
        }

        public void DeleteVersion(int version)
        {
            XmlElement v = VersionElement.ChildNodes.OfType<XmlElement>()
                .FirstOrDefault(e => e.Name == "Version" && e.GetAttribute("Number") == version.ToString(CultureInfo.InvariantCulture));
            if (v != null) VersionElement.RemoveChild(v);
        }

        /// <summary>
        /// The version history: Version elements (Number, User, Date, Comment) holding Transaction elements
        /// (Id, AuditTrail, User, Date, Comment; Change children with Path, Name, Old, New; a Signature child),
        /// committed transactions not yet in a version, and OpenTransaction elements for the open ones.
        /// </summary>
        public IXMLDOMNode VersionInfo
        {
            get
            {
                var info = (XmlElement)VersionElement.CloneNode(true);
                foreach (Transaction t in open) info.AppendChild(Describe(t, "OpenTransaction"));
                return XMLDOMNode.FromXmlNode(info);
            }
        }

        private XmlElement Describe(Transaction t, string name)
        {
            XmlElement record = xml.CreateElement(name);
            record.SetAttribute("Id", t.Id.ToString(CultureInfo.InvariantCulture));
            record.SetAttribute("AuditTrail", t.AuditTrail ? "true" : "false");
            record.SetAttribute("Comment", t.Comment);
            foreach (Change c in t.Changes)
            {
                XmlElement change = xml.CreateElement("Change");
                change.SetAttribute("Path", PathOf(c.Inserted || c.Removed ? c.Parent : c.Element));
                change.SetAttribute("Name", c.Inserted || c.Removed ? c.Element.Name : c.Name);
                change.SetAttribute("Old", c.Inserted ? "" : Short(c.Removed ? c.Element.GetAttribute("Key") : c.Old));
                change.SetAttribute("New", c.Removed ? "" : Short(c.Inserted ? c.Element.GetAttribute("Key") : c.New));
                record.AppendChild(change);
            }
            return record;
        }

        private static string Short(string value)
        {
            if (value == null) return "";
            return value.Length > 80 ? value.Substring(0, 77) + "..." : value;
        }

        private static string PathOf(XmlNode node)
        {
            var parts = new List<string>();
            for (XmlNode n = node; n is XmlElement && n.ParentNode is XmlElement; n = n.ParentNode)
            {
                string key = ((XmlElement)n).GetAttribute("Key");
                parts.Insert(0, key.Length > 0 ? n.Name + "[" + key + "]" : n.Name);
            }
            return string.Join("/", parts);
        }

        // ---- access strings and schema ----

        public IAgtDataAccess AgtDataAccess
        {
            get { return this; }
        }

        /// <summary>The value at an access string: an XPath from the container's root, e.g. Chipset/Chips/Chip/AssayHeader/@Title.</summary>
        public object Get(string accessString)
        {
            XmlNode node = Root.SelectSingleNode(accessString);
            if (node == null) return null;
            double number;
            return double.TryParse(node.InnerText, NumberStyles.Float, CultureInfo.InvariantCulture, out number) ? (object)number : node.InnerText;
        }

        public string Preview(string fileName)
        {
            return new Interop.AgtDataManager.AgtDataAccess().Preview(fileName);
        }

        /// <summary>The container's schema (DataContainer.xsd beside this assembly).</summary>
        public ISchema Schema()
        {
            var cache = new XMLSchemaCache40Class();
            cache.add("", Path.Combine(Path.GetDirectoryName(typeof(VespucciDC).Assembly.Location), "DataContainer.xsd"));
            return cache.getSchema("");
        }
    }
}
