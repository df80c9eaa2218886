// Stand-in for the MSHTML library (Interop.mshtml): an HTML document that holds its body's HTML and its
// style-sheet links, which is what the contexts' file-preview code writes. ToString gives the whole page
// (head with the style sheets, then the body), for the control that shows it.
using System.Collections.Generic;
using System.Net;
using System.Text;

namespace Interop.mshtml
{
    public interface IHTMLElement
    {
        string innerHTML { get; set; }
    }

    public interface IHTMLStyleSheet { }

    public interface IHTMLStyleSheetsCollection
    {
        int length { get; }
    }

    public interface IHTMLDocument2
    {
        IHTMLElement body { get; }
        IHTMLStyleSheetsCollection styleSheets { get; }
        IHTMLStyleSheet createStyleSheet(string bstrHref = "", int lIndex = -1);
    }

    public interface HTMLDocument : IHTMLDocument2 { }

    public class HTMLDocumentClass : HTMLDocument, IHTMLElement, IHTMLStyleSheetsCollection
    {
        private readonly List<StyleSheet> sheets_ = new List<StyleSheet>();

        public IHTMLElement body
        {
            get { return this; }
        }

        public string innerHTML { get; set; }

        public IHTMLStyleSheetsCollection styleSheets
        {
            get { return this; }
        }

        public int length
        {
            get { return sheets_.Count; }
        }

        /// <summary>Links a style sheet at lIndex (-1 or past the end: last).</summary>
        public IHTMLStyleSheet createStyleSheet(string bstrHref = "", int lIndex = -1)
        {
            var sheet = new StyleSheet(bstrHref ?? "");
            if (lIndex < 0 || lIndex > sheets_.Count) sheets_.Add(sheet);
            else sheets_.Insert(lIndex, sheet);
            return sheet;
        }

        public override string ToString()
        {
            var html = new StringBuilder("<html><head>");
            foreach (StyleSheet sheet in sheets_)
                if (sheet.href.Length > 0) html.Append("<link rel=\"stylesheet\" href=\"").Append(WebUtility.HtmlEncode(sheet.href)).Append("\"/>");
            return html.Append("</head><body>").Append(innerHTML).Append("</body></html>").ToString();
        }

        private class StyleSheet : IHTMLStyleSheet
        {
            internal StyleSheet(string href)
            {
                this.href = href;
            }

            public string href { get; private set; }
        }
    }
}
