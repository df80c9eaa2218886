// Helper of the service stand-ins: moves between the XML library stand-in's nodes (Interop.msxml4) and System.Xml.
using System;
using System.Xml;

namespace Interop
{
    internal static class XmlNodes
    {
        /// <summary>The System.Xml node behind an msxml4 node (or the node itself when it is one).</summary>
        public static XmlNode ToXmlNode(object node)
        {
            var view = node as Interop.msxml4.XMLDOMNode;
            if (view != null) return view.Node;
            var plain = node as XmlNode;
            if (plain != null) return plain;
            throw new ArgumentException("Not an XML node: " + (node == null ? "Nothing" : node.GetType().FullName));
        }

        public static Interop.msxml4.IXMLDOMNode ToDom(XmlNode node)
        {
            return Interop.msxml4.XMLDOMNode.FromXmlNode(node);
        }
    }
}
