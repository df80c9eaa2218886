// Stand-in for the ActiveBar 2 ActiveX control (menus, toolbars and popup menus of a context) as a plain WinForms
// control with the names that the code uses: AxInterop.Actbar2.AxActiveBar2 and Interop.Actbar2.Band/Tool.
//
// Layout format. The designer's OcxState (an AxInterop.OcxText in the .resx) holds the bands and tools as text,
// one item a line, fields separated by ';', each field key=value (unknown keys are kept and written back by Save):
//   Band=AGT_CONTEXT_MENU;Caption=&File;Type=Menu        a band: its name, caption, Type Menu | Toolbar | Popup
//   Tool=8;Name=mnuOpen;Caption=&Open...;SubBand=;Visible=1;Enabled=1
//                                                        a tool of the band above: its command id, its key (Name),
//                                                        caption, the band it opens (SubBand), Visible, Enabled
// A tool with Caption=- is a separator. Empty lines and lines starting with '#' are skipped. Each Tool line is one instance of the tool in its band; the
// control's Tools collection holds the first instance of each key, and ApplyAll(tool) gives the tool's Visible and
// Enabled state to its instances in the other bands. Save(band, "", 2) returns the band's line and its tools' lines
// in this format, with their current state (the contexts hand these texts to the shell from MenuItems/ToolBarItems).
using System;
using System.Collections;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;
using Interop.Actbar2;

namespace Interop.Actbar2
{
    // Ordered key=value fields of one layout line.
    public abstract class LayoutItem
    {
        internal readonly List<KeyValuePair<string, string>> Fields = new List<KeyValuePair<string, string>>();

        internal string Get(string key)
        {
            foreach (var f in Fields)
                if (string.Equals(f.Key, key, StringComparison.OrdinalIgnoreCase))
                    return f.Value;
            return "";
        }

        internal void Set(string key, string value)
        {
            for (int i = 0; i < Fields.Count; i++)
                if (string.Equals(Fields[i].Key, key, StringComparison.OrdinalIgnoreCase))
                {
                    Fields[i] = new KeyValuePair<string, string>(Fields[i].Key, value);
                    return;
                }
            Fields.Add(new KeyValuePair<string, string>(key, value));
        }

        internal static void Parse(string line, LayoutItem item)
        {
            foreach (var part in line.Split(';'))
            {
                int eq = part.IndexOf('=');
                if (eq > 0)
                    item.Set(part.Substring(0, eq).Trim(), part.Substring(eq + 1).Trim());
            }
        }

        internal string Line()
        {
            return string.Join(";", Fields.Select(f => f.Key + "=" + f.Value));
        }
    }

    public class Tool : LayoutItem
    {
        public int ToolID
        {
            get { int.TryParse(Get("Tool"), out int id); return id; }
        }

        public string Name => Get("Name");

        public string Caption
        {
            get { return Get("Caption"); }
            set { Set("Caption", value ?? ""); }
        }

        public string SubBand
        {
            get { return Get("SubBand"); }
            set { Set("SubBand", value ?? ""); }
        }

        public bool Visible
        {
            get { return Get("Visible") != "0"; }
            set { Set("Visible", value ? "1" : "0"); }
        }

        public bool Enabled
        {
            get { return Get("Enabled") != "0"; }
            set { Set("Enabled", value ? "1" : "0"); }
        }
    }

    public class Band : LayoutItem
    {
        internal AxInterop.Actbar2.AxActiveBar2 Owner;

        public string Name => Get("Band");

        public string Caption
        {
            get { return Get("Caption"); }
            set { Set("Caption", value ?? ""); }
        }

        public Tools Tools { get; } = new Tools();

        // Shows the band as a popup menu at the mouse position; BandOpen comes first, so that its handlers can set the
        // tools' state, and BandClose after the menu has closed.
        public void PopupMenu()
        {
            Owner.OpenPopup(this);
        }
    }

    public class Tools : IEnumerable
    {
        internal readonly List<Tool> List = new List<Tool>();

        public int Count => List.Count;

        // A number is a position (0 based), anything else a tool key.
        public Tool this[object index]
        {
            get
            {
                if (index is string key)
                    return List.FirstOrDefault(t => string.Equals(t.Name, key, StringComparison.OrdinalIgnoreCase))
                        ?? throw new ArgumentException("Tool not found: " + key);
                return List[Convert.ToInt32(index)];
            }
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }

    public class Bands : IEnumerable
    {
        internal readonly List<Band> List = new List<Band>();

        public int Count => List.Count;

        // A number is a position (0 based), anything else a band name.
        public Band this[object index]
        {
            get
            {
                if (index is string name)
                    return List.FirstOrDefault(b => string.Equals(b.Name, name, StringComparison.OrdinalIgnoreCase))
                        ?? throw new ArgumentException("Band not found: " + name);
                return List[Convert.ToInt32(index)];
            }
        }

        public IEnumerator GetEnumerator() => List.GetEnumerator();
    }
}

namespace AxInterop.Actbar2
{
    public class IActiveBar2Events_ToolClickEvent
    {
        public Tool tool;

        public IActiveBar2Events_ToolClickEvent(Tool tool)
        {
            this.tool = tool;
        }
    }

    public class IActiveBar2Events_BandOpenEvent
    {
        public Band band;

        public IActiveBar2Events_BandOpenEvent(Band band)
        {
            this.band = band;
        }
    }

    public class IActiveBar2Events_BandCloseEvent
    {
        public Band band;

        public IActiveBar2Events_BandCloseEvent(Band band)
        {
            this.band = band;
        }
    }

    public delegate void IActiveBar2Events_ToolClickEventHandler(object sender, IActiveBar2Events_ToolClickEvent e);
    public delegate void IActiveBar2Events_BandOpenEventHandler(object sender, IActiveBar2Events_BandOpenEvent e);
    public delegate void IActiveBar2Events_BandCloseEventHandler(object sender, IActiveBar2Events_BandCloseEvent e);

    public class AxActiveBar2 : Control, ISupportInitialize
    {
        private AxHost.State ocxState_;

        public event IActiveBar2Events_ToolClickEventHandler ToolClick;
        public event IActiveBar2Events_BandOpenEventHandler BandOpen;
        public event IActiveBar2Events_BandCloseEventHandler BandClose;

        public Bands Bands { get; } = new Bands();

        // Every tool of the control, one per key.
        public Tools Tools { get; } = new Tools();

        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AxHost.State OcxState
        {
            get { return ocxState_; }
            set
            {
                ocxState_ = value;
                Load(OcxText.Of(value));
            }
        }

        private void Load(string layout)
        {
            Bands.List.Clear();
            Tools.List.Clear();
            Band band = null;
            foreach (var raw in layout.Split('\r', '\n'))
            {
                string line = raw.Trim();
                if (line.Length == 0 || line.StartsWith("#"))
                    continue;
                if (line.StartsWith("Band=", StringComparison.OrdinalIgnoreCase))
                {
                    band = new Band { Owner = this };
                    LayoutItem.Parse(line, band);
                    Bands.List.Add(band);
                }
                else if (line.StartsWith("Tool=", StringComparison.OrdinalIgnoreCase) && band != null)
                {
                    var tool = new Tool();
                    LayoutItem.Parse(line, tool);
                    tool.Visible = tool.Visible;
                    tool.Enabled = tool.Enabled;
                    if (!Tools.List.Any(t => string.Equals(t.Name, tool.Name, StringComparison.OrdinalIgnoreCase)))
                        Tools.List.Add(tool);
                    band.Tools.List.Add(tool);
                }
            }
        }

        // Gives every instance of the tool (same command id, in any band) the Visible and Enabled state of this one.
        public void ApplyAll(Tool tool)
        {
            foreach (var band in Bands.List)
                foreach (var other in band.Tools.List)
                    if (other != tool && other.ToolID == tool.ToolID)
                    {
                        other.Visible = tool.Visible;
                        other.Enabled = tool.Enabled;
                    }
        }

        // The layout text of one band and its tools (see the top of this file); written to fileName too when one is given.
        public object Save(string bandName, string fileName, int saveType)
        {
            var band = Bands[bandName];
            var text = new StringBuilder(band.Line()).Append("\n");
            foreach (Tool tool in band.Tools)
                text.Append(tool.Line()).Append("\n");
            if (!string.IsNullOrEmpty(fileName))
                File.WriteAllText(fileName, text.ToString());
            return text.ToString();
        }

        internal void OpenPopup(Band band)
        {
            BandOpen?.Invoke(this, new IActiveBar2Events_BandOpenEvent(band));
            var menu = new ContextMenuStrip();
            Fill(menu.Items, band, 0);
            menu.Closed += (s, e) =>
            {
                BandClose?.Invoke(this, new IActiveBar2Events_BandCloseEvent(band));
                if (menu.IsHandleCreated)
                    menu.BeginInvoke((Action)menu.Dispose);
            };
            menu.Show(Cursor.Position);
        }

        private void Fill(ToolStripItemCollection items, Band band, int depth)
        {
            foreach (Tool tool in band.Tools)
            {
                if (!tool.Visible)
                    continue;
                if (tool.Caption == "-")
                {
                    items.Add(new ToolStripSeparator());
                    continue;
                }
                var item = new ToolStripMenuItem(tool.Caption) { Enabled = tool.Enabled };
                var t = tool;
                if (tool.SubBand.Length > 0 && depth < 8)
                    Fill(item.DropDownItems, Bands[tool.SubBand], depth + 1);
                else
                    item.Click += (s, e) => ToolClick?.Invoke(this, new IActiveBar2Events_ToolClickEvent(t));
                items.Add(item);
            }
        }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}
