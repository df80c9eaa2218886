// Stand-in for the MSXML 4.0 COM library (Interop.msxml4, also reached as MSXML2): the DOM document, nodes,
// node lists, parse errors and the schema object model, written as views over System.Xml. Only the members
// that the project's code calls. XPath selections honour the SelectionNamespaces property; transformNode runs
// XSLT; dataType/nodeTypedValue convert typed values (dateTime, date, time, numbers, boolean).
// Other stand-ins reach the System.Xml node behind a node through XMLDOMNode.Node and wrap one with
// XMLDOMNode.FromXmlNode.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.Runtime.CompilerServices;
using System.Runtime.InteropServices;
using System.Text.RegularExpressions;
using System.Xml;
using System.Xml.Schema;
using System.Xml.Xsl;

namespace Interop.msxml4
{
    /// <summary>
    /// async is stored but never read in this stub: load and loadXML always finish parsing before
    /// they return, whereas MSXML with async true may return while the document is still loading.
    /// </summary>
    public enum DOMNodeType
    {
        NODE_ELEMENT = 1,
    }

    public interface IXMLDOMNode
    {
        IXMLDOMNode parentNode { get; }
        IXMLDOMNode firstChild { get; }
        IXMLDOMNode nextSibling { get; }
        IXMLDOMNamedNodeMap attributes { get; }
        DOMDocument40 ownerDocument { get; }
        string text { get; set; }
        string xml { get; }
        object nodeTypedValue { get; set; }
        object dataType { get; set; }
        IXMLDOMNode appendChild(IXMLDOMNode newChild);
        IXMLDOMNode removeChild(IXMLDOMNode childNode);
        IXMLDOMNode selectSingleNode(string queryString);
        IXMLDOMNodeList selectNodes(string queryString);
        string transformNode(IXMLDOMNode stylesheet);
    }

    public interface IXMLDOMElement : IXMLDOMNode { }

    public interface IXMLDOMAttribute : IXMLDOMNode { }

    public interface IXMLDOMNodeList : IEnumerable
    {
        int length { get; }
    }

    public interface IXMLDOMNamedNodeMap
    {
        IXMLDOMNode setNamedItem(IXMLDOMNode newItem);
    }

    public interface IXMLDOMParseError
    {
        string reason { get; }
    }

    [ComImport, Guid("6C2E7C4B-3B11-4E0B-9B7E-58D2A1E0C401"), CoClass(typeof(DOMDocument40Class))]
    public interface DOMDocument40 : IXMLDOMNode
    {
        bool @async { get; set; }
        bool resolveExternals { get; set; }
        bool preserveWhiteSpace { get; set; }
        IXMLDOMElement documentElement { get; }
        IXMLDOMParseError parseError { get; }
        bool load(object xmlSource);
        bool loadXML(string bstrXML);
        void save(object destination);
        IXMLDOMElement createElement(string tagName);
        IXMLDOMAttribute createAttribute(string name);
        IXMLDOMNode createNode(object type, string name, string namespaceURI);
        void setProperty(string name, object value);
    }

    /// <summary>A DOM node: a view of one System.Xml node. One view per node, so views compare with Is.</summary>
    public class XMLDOMNode : IXMLDOMNode, MSXML2.IXMLDOMNode
    {
        private static readonly ConditionalWeakTable<XmlNode, XMLDOMNode> Views = new ConditionalWeakTable<XmlNode, XMLDOMNode>();
        private XmlNode node_;
        private string dataType_;

        internal XMLDOMNode(XmlNode node)
        {
            node_ = node;
        }

        /// <summary>The System.Xml node behind this view.</summary>
        public XmlNode Node
        {
            get { return node_; }
        }

        /// <summary>The view of a System.Xml node (Nothing for Nothing).</summary>
        public static IXMLDOMNode FromXmlNode(XmlNode node)
        {
            return Wrap(node);
        }

        internal static XMLDOMNode Wrap(XmlNode node)
        {
            if (node == null) return null;
            return Views.GetValue(node, n =>
            {
                switch (n.NodeType)
                {
                    case XmlNodeType.Document: return new DOMDocument40Class((XmlDocument)n);
                    case XmlNodeType.Element: return new XMLDOMElement(n);
                    case XmlNodeType.Attribute: return new XMLDOMAttribute(n);
                    default: return new XMLDOMNode(n);
                }
            });
        }

        internal static void Rebind(XMLDOMNode view, XmlNode node)
        {
            Views.Remove(view.node_);
            view.node_ = node;
            Views.Add(node, view);
        }

        internal static XmlNode Unwrap(IXMLDOMNode node)
        {
            if (node == null) return null;
            var view = node as XMLDOMNode;
            if (view == null) throw new ArgumentException("Not a node of this DOM.");
            return view.node_;
        }

        private XmlDocument Document
        {
            get { return node_ as XmlDocument ?? node_.OwnerDocument; }
        }

        public IXMLDOMNode parentNode
        {
            get { return Wrap(node_ is XmlAttribute ? null : node_.ParentNode); }
        }

        public IXMLDOMNode firstChild
        {
            get { return Wrap(node_.FirstChild); }
        }

        public IXMLDOMNode nextSibling
        {
            get { return Wrap(node_.NextSibling); }
        }

        public IXMLDOMNamedNodeMap attributes
        {
            get { return node_.Attributes == null ? null : new XMLDOMNamedNodeMap((XmlElement)node_); }
        }

        public DOMDocument40 ownerDocument
        {
            get { return (DOMDocument40)Wrap(node_.OwnerDocument); }
        }

        public string text
        {
            get { return node_.InnerText; }
            set { node_.InnerText = value; }
        }

        public string xml
        {
            get { return node_.OuterXml; }
        }

        /// <summary>
        /// This stub keeps dataType only on this view and never writes it into the document, so xml
        /// shows no dt:dt attribute as MSXML's does. Types without a case below, such as
        /// bin.base64, read and write as plain text here, where MSXML converts them.
        /// </summary>
        public object dataType
        {
            get { return dataType_; }
            set { dataType_ = value == null ? null : Convert.ToString(value, CultureInfo.InvariantCulture); }
        }

        public object nodeTypedValue
        {
            get
            {
                string text = node_.InnerText;
                switch (dataType_)
                {
                    case "dateTime":
                    case "dateTime.tz":
                    case "date":
                    case "time":
                        return XmlConvert.ToDateTime(text, XmlDateTimeSerializationMode.RoundtripKind);
                    case "int":
                    case "i4":
                        return XmlConvert.ToInt32(text);
                    case "number":
                    case "float":
                    case "r8":
                        return XmlConvert.ToDouble(text);
                    case "boolean":
                        return text == "1" || text == "true";
                    default:
                        return text;
                }
            }
            set
            {
                string text;
                switch (dataType_)
                {
                    case "dateTime":
                    case "dateTime.tz":
                        DateTime dt = Convert.ToDateTime(value, CultureInfo.CurrentCulture);
                        text = dt.ToString(dt.Millisecond == 0 ? "yyyy-MM-dd'T'HH:mm:ss" : "yyyy-MM-dd'T'HH:mm:ss.fff", CultureInfo.InvariantCulture);
                        break;
                    case "date":
                        text = Convert.ToDateTime(value, CultureInfo.CurrentCulture).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture);
                        break;
                    case "time":
                        text = Convert.ToDateTime(value, CultureInfo.CurrentCulture).ToString("HH:mm:ss", CultureInfo.InvariantCulture);
                        break;
                    case "boolean":
                        text = Convert.ToBoolean(value, CultureInfo.CurrentCulture) ? "1" : "0";
                        break;
                    default:
                        text = Convert.ToString(value, CultureInfo.InvariantCulture);
                        break;
                }
                node_.InnerText = text;
            }
        }

        public IXMLDOMNode appendChild(IXMLDOMNode newChild)
        {
            XmlNode child = Adopt(Unwrap(newChild));
            return Wrap(node_.AppendChild(child));
        }

        /// <summary>A node of another document is moved into this one (MSXML allows that; System.Xml imports).</summary>
        internal XmlNode Adopt(XmlNode child)
        {
            XmlDocument doc = Document;
            if (child.OwnerDocument == doc) return child;
            if (child.ParentNode != null) child.ParentNode.RemoveChild(child);
            else if (child is XmlAttribute && ((XmlAttribute)child).OwnerElement != null)
                ((XmlAttribute)child).OwnerElement.Attributes.Remove((XmlAttribute)child);
            return doc.ImportNode(child, true);
        }

        public IXMLDOMNode removeChild(IXMLDOMNode childNode)
        {
            return Wrap(node_.RemoveChild(Unwrap(childNode)));
        }

        public IXMLDOMNode selectSingleNode(string queryString)
        {
            return Wrap(node_.SelectSingleNode(queryString, Namespaces()));
        }

        public IXMLDOMNodeList selectNodes(string queryString)
        {
            var nodes = new List<IXMLDOMNode>();
            foreach (XmlNode n in node_.SelectNodes(queryString, Namespaces())) nodes.Add(Wrap(n));
            return new XMLDOMNodeList(nodes);
        }

        private XmlNamespaceManager Namespaces()
        {
            return ((DOMDocument40Class)Wrap(Document)).SelectionNamespaces();
        }

        public string transformNode(IXMLDOMNode stylesheet)
        {
            var xslt = new XslCompiledTransform();
            using (var reader = XmlReader.Create(new StringReader(Unwrap(stylesheet).OuterXml)))
                xslt.Load(reader, new XsltSettings(true, false), new XmlUrlResolver());
            using (var writer = new StringWriter(CultureInfo.InvariantCulture))
            {
                xslt.Transform(node_, null, writer);
                return writer.ToString();
            }
        }
    }

    public class XMLDOMElement : XMLDOMNode, IXMLDOMElement
    {
        internal XMLDOMElement(XmlNode node) : base(node) { }
    }

    public class XMLDOMAttribute : XMLDOMNode, IXMLDOMAttribute
    {
        internal XMLDOMAttribute(XmlNode node) : base(node) { }
    }

    /// <summary>The result of a selection, fixed when it is made, so that its nodes may be removed while it is walked.</summary>
    public class XMLDOMNodeList : IXMLDOMNodeList
    {
        private readonly List<IXMLDOMNode> nodes_;

        internal XMLDOMNodeList(List<IXMLDOMNode> nodes)
        {
            nodes_ = nodes;
        }

        public int length
        {
            get { return nodes_.Count; }
        }

        public IEnumerator GetEnumerator()
        {
            return nodes_.GetEnumerator();
        }
    }

    public class XMLDOMNamedNodeMap : IXMLDOMNamedNodeMap
    {
        private readonly XmlElement owner_;

        internal XMLDOMNamedNodeMap(XmlElement owner)
        {
            owner_ = owner;
        }

        public IXMLDOMNode setNamedItem(IXMLDOMNode newItem)
        {
            var attribute = (XmlAttribute)((XMLDOMNode)XMLDOMNode.Wrap(owner_)).Adopt(XMLDOMNode.Unwrap(newItem));
            owner_.Attributes.SetNamedItem(attribute);
            return XMLDOMNode.Wrap(attribute);
        }
    }

    public class XMLDOMParseError : IXMLDOMParseError
    {
        private readonly string reason_;

        internal XMLDOMParseError(string reason)
        {
            reason_ = reason;
        }

        public string reason
        {
            get { return reason_; }
        }
    }

    /// <summary>The DOM document. A failed load leaves it empty with the failure in parseError.</summary>
    public class DOMDocument40Class : XMLDOMNode, DOMDocument40
    {
        private readonly Dictionary<string, object> properties_ = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        private XmlNamespaceManager namespaces_;
        private IXMLDOMParseError parseError_ = new XMLDOMParseError("");

        public DOMDocument40Class() : this(new XmlDocument())
        {
            XMLDOMNode.Rebind(this, Doc);
        }

        internal DOMDocument40Class(XmlDocument doc) : base(doc)
        {
            @async = true;
        }

        private XmlDocument Doc
        {
            get { return (XmlDocument)Node; }
        }

        public bool @async { get; set; }

        public bool resolveExternals { get; set; }

        public bool preserveWhiteSpace
        {
            get { return Doc.PreserveWhitespace; }
            set { Doc.PreserveWhitespace = value; }
        }

        public IXMLDOMElement documentElement
        {
            get { return (IXMLDOMElement)Wrap(Doc.DocumentElement); }
        }

        public IXMLDOMParseError parseError
        {
            get { return parseError_; }
        }

        /// <summary>
        /// xmlSource is taken only as a local file path in this stub, while MSXML's load also
        /// accepts URLs and stream or document objects.
        /// </summary>
        public bool load(object xmlSource)
        {
            string path = Convert.ToString(xmlSource, CultureInfo.InvariantCulture);
            try
            {
                using (var stream = new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.Read))
                    return Parse(XmlReader.Create(stream, ReaderSettings(), Path.GetFullPath(path)));
            }
            catch (Exception ex) when (ex is IOException || ex is UnauthorizedAccessException || ex is ArgumentException)
            {
                return Fail(ex.Message);
            }
        }

        public bool loadXML(string bstrXML)
        {
            return Parse(XmlReader.Create(new StringReader(bstrXML ?? ""), ReaderSettings()));
        }

        private XmlReaderSettings ReaderSettings()
        {
            return new XmlReaderSettings
            {
                DtdProcessing = DtdProcessing.Parse,
                XmlResolver = resolveExternals ? new XmlUrlResolver() : null,
            };
        }

        private bool Parse(XmlReader reader)
        {
            var doc = new XmlDocument { PreserveWhitespace = preserveWhiteSpace };
            try
            {
                using (reader) doc.Load(reader);
            }
            catch (XmlException ex)
            {
                return Fail(ex.Message);
            }
            Replace(doc);
            parseError_ = new XMLDOMParseError("");
            return true;
        }

        private bool Fail(string reason)
        {
            Replace(new XmlDocument { PreserveWhitespace = preserveWhiteSpace });
            parseError_ = new XMLDOMParseError(reason);
            return false;
        }

        private void Replace(XmlDocument doc)
        {
            XMLDOMNode.Rebind(this, doc);
            namespaces_ = null;
        }

        /// <summary>
        /// destination is taken only as a file path in this stub, while MSXML's save also accepts
        /// objects such as another DOM document or a stream.
        /// </summary>
        public void save(object destination)
        {
            string path = Convert.ToString(destination, CultureInfo.InvariantCulture);
            using (var stream = new FileStream(path, FileMode.Create, FileAccess.Write, FileShare.None))
                Doc.Save(stream);
        }

        public IXMLDOMElement createElement(string tagName)
        {
            return (IXMLDOMElement)Wrap(Doc.CreateElement(tagName));
        }

        public IXMLDOMAttribute createAttribute(string name)
        {
            return (IXMLDOMAttribute)Wrap(Doc.CreateAttribute(name));
        }

        /// <summary>
        /// Only a numeric type works in this stub, because the DOM node type numbers equal
        /// XmlNodeType's. A type name such as "element", which MSXML's createNode also accepts,
        /// throws FormatException here.
        /// </summary>
        public IXMLDOMNode createNode(object type, string name, string namespaceURI)
        {
            var nodeType = (XmlNodeType)Convert.ToInt32(type, CultureInfo.InvariantCulture);
            return Wrap(Doc.CreateNode(nodeType, name, namespaceURI ?? ""));
        }

        /// <summary>
        /// Any property name is stored in this stub and only SelectionNamespaces is ever read,
        /// while MSXML rejects names it does not know.
        /// </summary>
        public void setProperty(string name, object value)
        {
            properties_[name] = value;
            namespaces_ = null;
        }

        /// <summary>The prefixes that SelectionNamespaces declares ("xmlns:p='uri' ..."), for XPath selections.</summary>
        internal XmlNamespaceManager SelectionNamespaces()
        {
            if (namespaces_ != null) return namespaces_;
            var manager = new XmlNamespaceManager(Doc.NameTable);
            object declarations;
            if (properties_.TryGetValue("SelectionNamespaces", out declarations) && declarations != null)
            {
                foreach (Match m in Regex.Matches(declarations.ToString(), @"xmlns:([^\s=]+)\s*=\s*(['""])(.*?)\2"))
                    manager.AddNamespace(m.Groups[1].Value, m.Groups[3].Value);
            }
            return namespaces_ = manager;
        }
    }

    // ---- Schema object model: the schemas of a schema cache, their global elements, types and attributes.

    public interface ISchemaItem { }

    public interface ISchema : ISchemaItem
    {
        ISchemaItemCollection elements { get; }
    }

    public interface ISchemaItemCollection
    {
        ISchemaItem itemByName(string name);
    }

    public interface ISchemaStringCollection
    {
        string item(int index);
    }

    public interface ISchemaElement : ISchemaItem
    {
        ISchemaType type { get; }
    }

    public interface ISchemaType : ISchemaItem
    {
        ISchemaStringCollection enumeration { get; }
    }

    public interface ISchemaComplexType : ISchemaType
    {
        ISchemaItemCollection attributes { get; }
    }

    public interface ISchemaAttribute : ISchemaItem
    {
        string fixedValue { get; }
    }

    [ComImport, Guid("6C2E7C4B-3B11-4E0B-9B7E-58D2A1E0C402"), CoClass(typeof(XMLSchemaCache40Class))]
    public interface XMLSchemaCache40
    {
        void add(string namespaceURI, object var);
        ISchema getSchema(string namespaceURI);
    }

    /// <summary>A schema cache: add takes an XSD file path or a loaded DOMDocument40; getSchema gives the compiled schema.</summary>
    public class XMLSchemaCache40Class : XMLSchemaCache40
    {
        private readonly XmlSchemaSet set_ = new XmlSchemaSet();

        public void add(string namespaceURI, object var)
        {
            var doc = var as XMLDOMNode;
            XmlReader reader = doc != null
                ? new XmlNodeReader(doc.Node)
                : XmlReader.Create(new FileStream(Convert.ToString(var, CultureInfo.InvariantCulture), FileMode.Open, FileAccess.Read, FileShare.Read));
            using (reader) set_.Add(string.IsNullOrEmpty(namespaceURI) ? null : namespaceURI, reader);
            set_.Compile();
        }

        public ISchema getSchema(string namespaceURI)
        {
            foreach (XmlSchema schema in set_.Schemas(namespaceURI ?? ""))
                return new SchemaView(schema);
            return null;
        }
    }

    internal class SchemaView : ISchema
    {
        private readonly XmlSchema schema_;

        internal SchemaView(XmlSchema schema)
        {
            schema_ = schema;
        }

        public ISchemaItemCollection elements
        {
            get { return new SchemaItems(schema_.Elements); }
        }
    }

    internal class SchemaItems : ISchemaItemCollection
    {
        private readonly XmlSchemaObjectTable table_;

        internal SchemaItems(XmlSchemaObjectTable table)
        {
            table_ = table;
        }

        public ISchemaItem itemByName(string name)
        {
            foreach (XmlQualifiedName qname in table_.Names)
            {
                if (qname.Name != name) continue;
                var element = table_[qname] as XmlSchemaElement;
                if (element != null) return new SchemaElementView(element);
                return new SchemaAttributeView((XmlSchemaAttribute)table_[qname]);
            }
            return null;
        }
    }

    internal class SchemaElementView : ISchemaElement
    {
        private readonly XmlSchemaElement element_;

        internal SchemaElementView(XmlSchemaElement element)
        {
            element_ = element;
        }

        public ISchemaType type
        {
            get
            {
                var complex = element_.ElementSchemaType as XmlSchemaComplexType;
                return complex != null ? new SchemaComplexTypeView(complex) : new SchemaTypeView(element_.ElementSchemaType);
            }
        }
    }

    internal class SchemaTypeView : ISchemaType
    {
        protected readonly XmlSchemaType type_;

        internal SchemaTypeView(XmlSchemaType type)
        {
            type_ = type;
        }

        /// <summary>The enumeration facets of the type's restriction, or of the nearest base type that has them.</summary>
        public ISchemaStringCollection enumeration
        {
            get
            {
                var values = new List<string>();
                for (XmlSchemaType t = type_; t != null && values.Count == 0; t = t.BaseXmlSchemaType)
                {
                    XmlSchemaObjectCollection facets = null;
                    var simple = t as XmlSchemaSimpleType;
                    var complex = t as XmlSchemaComplexType;
                    if (simple != null && simple.Content is XmlSchemaSimpleTypeRestriction)
                        facets = ((XmlSchemaSimpleTypeRestriction)simple.Content).Facets;
                    else if (complex != null && complex.ContentModel != null && complex.ContentModel.Content is XmlSchemaSimpleContentRestriction)
                        facets = ((XmlSchemaSimpleContentRestriction)complex.ContentModel.Content).Facets;
                    if (facets == null) continue;
                    foreach (XmlSchemaObject facet in facets)
                        if (facet is XmlSchemaEnumerationFacet) values.Add(((XmlSchemaEnumerationFacet)facet).Value);
                }
                return new SchemaStrings(values);
            }
        }
    }

    internal class SchemaComplexTypeView : SchemaTypeView, ISchemaComplexType
    {
        internal SchemaComplexTypeView(XmlSchemaComplexType type) : base(type) { }

        public ISchemaItemCollection attributes
        {
            get { return new SchemaItems(((XmlSchemaComplexType)type_).AttributeUses); }
        }
    }

    internal class SchemaAttributeView : ISchemaAttribute
    {
        private readonly XmlSchemaAttribute attribute_;

        internal SchemaAttributeView(XmlSchemaAttribute attribute)
        {
            attribute_ = attribute;
        }

        public string fixedValue
        {
            get { return attribute_.FixedValue; }
        }
    }

    internal class SchemaStrings : ISchemaStringCollection
    {
        private readonly List<string> values_;

        internal SchemaStrings(List<string> values)
        {
            values_ = values;
        }

        public string item(int index)
        {
            return values_[index];
        }
    }
}

namespace MSXML2
{
    /// <summary>The same node under the MSXML2 name: every Interop.msxml4 node is one.</summary>
    public interface IXMLDOMNode : Interop.msxml4.IXMLDOMNode { }
}
