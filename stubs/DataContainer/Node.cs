// Stand-in for the data container's storage: every data container object is a view over one element of
// a System.Xml document, which is also the file format of chip data files (.xad) and assay files (.xsy).
// Values are attributes (invariant culture; signals are space-separated numbers), collections are child
// elements with a Key attribute. Each change goes through the owning VespucciDC, which logs it in the
// open transaction, so transactions can be committed (into the file's version history) or rolled back.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Linq;
using System.Runtime.CompilerServices;
using System.Xml;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.DataContainer
{
    /// <summary>Base of every data container object: the element it shows and its container.</summary>
    public abstract class DCNode
    {
        internal VespucciDC Doc;
        internal XmlElement E;
        private readonly Dictionary<string, KeyValuePair<string, object>> cache = new Dictionary<string, KeyValuePair<string, object>>();

        internal void Bind(VespucciDC doc, XmlElement element)
        {
            Doc = doc;
            E = element;
        }

        /// <summary>The element's key within its collection.</summary>
        internal string Key
        {
            get { return E.GetAttribute("Key"); }
        }

        protected T G<T>([CallerMemberName] string name = null)
        {
            if (!E.HasAttribute(name)) return typeof(T) == typeof(string) ? (T)(object)"" : default(T);
            string text = E.GetAttribute(name);
            if (typeof(T) == typeof(float[]))
            {
                // Signals are parsed once per stored text.
                KeyValuePair<string, object> hit;
                if (cache.TryGetValue(name, out hit) && ReferenceEquals(hit.Key, text)) return (T)hit.Value;
                object parsed = Conv.FromText(typeof(T), text);
                cache[name] = new KeyValuePair<string, object>(text, parsed);
                return (T)parsed;
            }
            return (T)Conv.FromText(typeof(T), text);
        }

        protected void P<T>(T value, [CallerMemberName] string name = null)
        {
            string text = Conv.ToText(value);
            Doc.SetAttribute(E, name, text);
            if (value is float[]) cache[name] = new KeyValuePair<string, object>(E.GetAttribute(name), value);
        }

        /// <summary>The child object stored under the given element name; created when missing.</summary>
        protected T Child<T>(string name) where T : DCNode, new()
        {
            return Doc.Wrap<T>(Doc.ChildElement(E, name, null));
        }

        /// <summary>The child object, created when missing as a copy of the template element.</summary>
        internal T Child<T>(string name, Func<XmlElement> template) where T : DCNode, new()
        {
            return Doc.Wrap<T>(Doc.ChildElement(E, name, template));
        }

        /// <summary>Replaces this object's values and content by copies of the source's (logged as changes).</summary>
        public void CopyFrom(DCNode source)
        {
            foreach (XmlAttribute a in E.Attributes.Cast<XmlAttribute>().ToList())
                if (a.Name != "Key" && !source.E.HasAttribute(a.Name)) Doc.SetAttribute(E, a.Name, null);
            foreach (XmlAttribute a in source.E.Attributes)
                if (a.Name != "Key") Doc.SetAttribute(E, a.Name, a.Value);
            foreach (XmlElement child in E.ChildNodes.OfType<XmlElement>().ToList()) Doc.Remove(child);
            foreach (XmlElement child in source.E.ChildNodes.OfType<XmlElement>())
                Doc.Insert(E, (XmlElement)E.OwnerDocument.ImportNode(child, true));
        }

        internal T Parent<T>() where T : DCNode, new()
        {
            for (XmlNode n = E.ParentNode; n is XmlElement; n = n.ParentNode)
                if (n.Name == typeof(T).Name) return Doc.Wrap<T>((XmlElement)n);
            return null;
        }
    }

    /// <summary>A keyed collection of data container objects (child elements with a Key attribute).</summary>
    public class DCCollection<T> : DCNode, IEnumerable<T> where T : DCNode, new()
    {
        private IEnumerable<XmlElement> Elements
        {
            get { return E.ChildNodes.OfType<XmlElement>(); }
        }

        public int Count
        {
            get { return Elements.Count(); }
        }

        public T First()
        {
            XmlElement e = Elements.FirstOrDefault();
            return e == null ? null : Doc.Wrap<T>(e);
        }

        /// <summary>Zero-based position.</summary>
        public T ItemAt(int index)
        {
            return Doc.Wrap<T>(Elements.ElementAt(index));
        }

        internal T Find(string key)
        {
            XmlElement e = Elements.FirstOrDefault(x => x.GetAttribute("Key") == key);
            return e == null ? null : Doc.Wrap<T>(e);
        }

        internal T AddKey(string key)
        {
            XmlElement e = E.OwnerDocument.CreateElement(typeof(T).Name);
            e.SetAttribute("Key", key);
            Doc.Insert(E, e);
            return Doc.Wrap<T>(e);
        }

        internal T FindOrAdd(string key)
        {
            return Find(key) ?? AddKey(key);
        }

        public void DeleteAll()
        {
            foreach (XmlElement e in Elements.ToList()) Doc.Remove(e);
        }

        internal void Delete(T item)
        {
            Doc.Remove(item.E);
        }

        public IEnumerator<T> GetEnumerator()
        {
            return Elements.ToList().Select(e => Doc.Wrap<T>(e)).GetEnumerator();
        }

        IEnumerator IEnumerable.GetEnumerator()
        {
            return GetEnumerator();
        }
    }

    /// <summary>
    /// A collection with one entry per channel. reTransformation names the channel that the analysis
    /// steps work on, the first detector channel, so its entries are those of Channel1.
    /// </summary>
    public class ChannelCollection<T> : DCCollection<T> where T : DCNode, new()
    {
        internal static string ChannelKey(ChannelIdConstant channel)
        {
            return (channel == ChannelIdConstant.reTransformation ? ChannelIdConstant.Channel1 : channel).ToString();
        }

        public bool Exists(ChannelIdConstant channel)
        {
            return Find(ChannelKey(channel)) != null;
        }

        /// <summary>The channel's entry, or null when it has none.</summary>
        public T Item(ChannelIdConstant channel)
        {
            return Find(ChannelKey(channel));
        }

        /// <summary>The channel's entry; the channel must have one.</summary>
        [IndexerName("ChannelItem")]
        public T this[ChannelIdConstant channel]
        {
            get
            {
                T item = Item(channel);
                if (item == null) throw new ArgumentException("No " + typeof(T).Name + " for channel " + channel);
                return item;
            }
        }

        public T ItemEnsure(ChannelIdConstant channel)
        {
            return FindOrAdd(ChannelKey(channel));
        }

        public T Add(ChannelIdConstant channel)
        {
            return FindOrAdd(ChannelKey(channel));
        }

        public void Delete(ChannelIdConstant channel)
        {
            T item = Item(channel);
            if (item != null) Delete(item);
        }
    }

    /// <summary>Text form of stored values.</summary>
    internal static class Conv
    {
        internal static string ToText(object value)
        {
            if (value == null) return "";
            var floats = value as float[];
            if (floats != null) return string.Join(" ", floats.Select(f => f.ToString("R", CultureInfo.InvariantCulture)));
            if (value is bool) return (bool)value ? "true" : "false";
            return Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        internal static object FromText(Type type, string text)
        {
            if (type == typeof(string)) return text;
            if (type == typeof(float[]))
                return text.Length == 0 ? new float[0] : text.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(s => float.Parse(s, CultureInfo.InvariantCulture)).ToArray();
            if (type.IsEnum) return Enum.Parse(type, text);
            if (type == typeof(bool)) return text == "1" || text.Equals("true", StringComparison.OrdinalIgnoreCase);
            if (text.Length == 0) return Activator.CreateInstance(type);
            return Convert.ChangeType(text, type, CultureInfo.InvariantCulture);
        }
    }
}
