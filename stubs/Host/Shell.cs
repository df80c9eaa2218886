// Stand-in for the host program (the application shell): a main window with the contexts in the left pane,
// the menu bar and toolbar of the active context, the body where UI components show, a context bar, a status
// bar and a progress bar. It creates each context and component by ProgId and hands them the app context,
// UI container and framework objects (this class). A command file (--commands FILE) drives it without a mouse:
//   context N|NAME        switch to a context (1-based index, ProgId or name)
//   menu ID [ARG ...]     a menu command of the active context (event 4002 with {ID, ARG ...})
//   event ID [ARG ...]    an event to the active context's Update
//   answer TEXT           the answer for the next message box or stand-in dialog (OK, Cancel, Yes, No, ...)
//   wait MS               let the window work for MS milliseconds
//   screenshot FILE       save the window as a PNG file
//   exit [CODE]           close the shell with that exit code
// InvokeUIComp with an empty ProgId clears the body.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Windows.Forms;
using Agilent.Bioanalyzer.Diagnostics;
using Interop.AgtRegAccess;
using Interop.AgtUIFramework;

namespace Host
{
    public class Shell : IAgtAppContext, IAgtUIContainer, IAgtUIFramework, IAgtUIFWInteraction,
        IAgtMenu, IAgtStatusBar, IAgtProgressBar, IAgtContextBar
    {
        /// <summary>The contexts of the program, in the order of the context bar.</summary>
        public static readonly string[] ContextProgIds =
        {
            "ZennoFen.CtrlDataContext", "AgtMethodContext.CtrMethodContext", "BelroDor.ctrlInstContext", "GalroLio.ctrlValidation",
        };

        /// <summary>The framework's event for a menu command: args = {command id, arguments ...}.</summary>
        public const int MenuItemClickEvent = (int)EnumAgtUIEventType.AGT_UI_MENU_ITEM_CLICK;

        private static readonly CodesiteTrace Trace = new CodesiteTrace("Shell", Color.Gray);

        public class LoadedContext
        {
            public int Cookie;
            public string ProgId;
            public IAgtUIContext Context;
            public Control Control;
        }

        public class Invocation
        {
            public string ProgId;
            public object Events;
            public object EventParams;
            public AgtUIContainerTypes ContainerType;
        }

        public readonly List<LoadedContext> Contexts = new List<LoadedContext>();
        public readonly Dictionary<string, object> Components = new Dictionary<string, object>(StringComparer.OrdinalIgnoreCase);
        public readonly List<Invocation> Invocations = new List<Invocation>();
        public readonly List<KeyValuePair<int, object>> FrameworkUpdates = new List<KeyValuePair<int, object>>();
        public readonly List<KeyValuePair<int, object>> AppUpdates = new List<KeyValuePair<int, object>>();

        public readonly Form Form;
        private readonly MenuStrip menuBar_ = new MenuStrip();
        private readonly ToolStrip toolBar_ = new ToolStrip();
        private readonly Panel contextPane_ = new Panel { Dock = DockStyle.Fill };
        private readonly ToolStrip contextSwitch_ = new ToolStrip { Dock = DockStyle.Bottom, GripStyle = ToolStripGripStyle.Hidden };
        private readonly Panel body_ = new Panel { Dock = DockStyle.Fill };
        private readonly Label contextBar_ = new Label { Dock = DockStyle.Top, Height = 22, TextAlign = ContentAlignment.MiddleLeft };
        private readonly ToolStripStatusLabel status_ = new ToolStripStatusLabel { Spring = true, TextAlign = ContentAlignment.MiddleLeft };
        private readonly ToolStripStatusLabel instrumentState_ = new ToolStripStatusLabel();
        private readonly ToolStripProgressBar progress_ = new ToolStripProgressBar();
        private readonly AgtMenuItemValues<bool> visible_, enable_, checked_;
        private readonly AgtMenuItemValues<string> caption_, toolTip_;
        private int lockCount_;
        private int progressMin_, progressMax_ = 100, progressValue_;
        private string context_ = "", documentState_ = "", eventText_ = "", chipImage_ = "";

        /// <summary>Events that a context sends through the app context for another context: the event id and that context's ProgId.</summary>
        public static readonly Dictionary<int, string> Routes = new Dictionary<int, string>
        {
            { 1002, "ZennoFen.CtrlDataContext" },        // a run's data file: add it to the Data context
            { 1003, "ZennoFen.CtrlDataContext" },        // select that file's node
            { 1004, "ZennoFen.CtrlDataContext" },        // the run state of that file
            { 1006, "BelroDor.ctrlInstContext" },        // a file opened in the Instrument context
            { 1007, "BelroDor.ctrlInstContext" },        // the online instruments
            { 1015, "AgtMethodContext.CtrMethodContext" }, // an assay to add to the Method context
        };

        public Shell()
        {
            Registry = new CRegAccess();
            string userId = Environment.UserName;
            string systemData = Path.Combine(Path.GetDirectoryName(Path.GetFullPath(CRegAccess.DefaultFile)), "SystemData", "SystemData.xml");
            Directory.CreateDirectory(Path.GetDirectoryName(systemData));
            RSManager = new Interop.RSManager.RSM(Interop.RSManager.RSM.DefaultRoleFile, userId);
            Log = new Interop.AgtLogObject.EventLog(Path.GetDirectoryName(systemData), userId);
            SDAL = new Interop.SystemDataAccess.SDALayer(systemData);
            visible_ = new AgtMenuItemValues<bool>(true, (id, v) => { ForItems(id, i => i.Visible = v); ShowParents(); });
            enable_ = new AgtMenuItemValues<bool>(true, (id, v) => ForItems(id, i => i.Enabled = v));
            checked_ = new AgtMenuItemValues<bool>(false, (id, v) => ForItems(id, i => { var m = i as ToolStripMenuItem; if (m != null) m.Checked = v; }));
            caption_ = new AgtMenuItemValues<string>(null, (id, v) => ForItems(id, i => i.Text = v));
            toolTip_ = new AgtMenuItemValues<string>(null, (id, v) => ForItems(id, i => i.ToolTipText = v));

            Form = new Form { Text = AppName, Size = new Size(1100, 760), StartPosition = FormStartPosition.CenterScreen };
            var split = new SplitContainer { Dock = DockStyle.Fill, FixedPanel = FixedPanel.Panel1 };
            Form.Load += (s, e) => split.SplitterDistance = 300;
            split.Panel1.Controls.Add(contextPane_);
            split.Panel1.Controls.Add(contextSwitch_);
            split.Panel2.Controls.Add(body_);
            split.Panel2.Controls.Add(contextBar_);
            var statusBar = new StatusStrip();
            statusBar.Items.AddRange(new ToolStripItem[] { status_, instrumentState_, progress_ });
            Form.Controls.Add(split);
            Form.Controls.Add(toolBar_);
            Form.Controls.Add(menuBar_);
            Form.Controls.Add(statusBar);
            Form.MainMenuStrip = menuBar_;
            Form.FormClosing += (s, e) =>
            {
                bool cancel = false;
                if (Current != null && !terminated_)
                    Current.Context.Leave(ref cancel);
                // Only the context may keep the window open (a refused focus change leaves Cancel set under Mono).
                e.Cancel = cancel;
                if (!cancel)
                    Terminate();
            };
        }

        public int ExitCode { get; set; }

        public LoadedContext Current { get; private set; }

        public object CurrentComponent { get; private set; }

        /// <summary>Creates each context by its ProgId and initialises it; a context that cannot be created is left out.</summary>
        public void LoadContexts()
        {
            foreach (string progId in ContextProgIds)
            {
                object created;
                try
                {
                    created = Microsoft.VisualBasic.Interaction.CreateObject(progId);
                }
                catch (Exception ex)
                {
                    Trace.TraceWarning("Context " + progId + " not loaded: " + ex.Message);
                    continue;
                }
                AddContext(progId, created as IAgtUIContext);
            }
            if (Contexts.Count > 0)
                SwitchTo(Contexts[0]);
        }

        public LoadedContext AddContext(string progId, IAgtUIContext context)
        {
            if (context == null)
                return null;
            var loaded = new LoadedContext { Cookie = Contexts.Count + 1, ProgId = progId, Context = context, Control = context as Control };
            if (loaded.Control != null)
            {
                loaded.Control.Dock = DockStyle.Fill;
                loaded.Control.Visible = false;
                contextPane_.Controls.Add(loaded.Control);
            }
            Contexts.Add(loaded);
            context.Init(loaded.Cookie, this, this, this);
            var button = new ToolStripButton(context.Name ?? progId);
            button.Click += (s, e) => SwitchTo(loaded);
            contextSwitch_.Items.Add(button);
            return loaded;
        }

        /// <summary>Leaves the active context (which may refuse) and enters another.</summary>
        public bool SwitchTo(LoadedContext target)
        {
            if (target == Current)
                return true;
            if (lockCount_ > 0 && Current != null)
                return false;
            if (Current != null)
            {
                bool cancel = false;
                Current.Context.Leave(ref cancel);
                if (cancel)
                    return false;
                if (Current.Control != null)
                    Current.Control.Visible = false;
            }
            Current = target;
            // The new context's menus start from its own bands, not from the state the last context left.
            visible_.Clear(); enable_.Clear(); checked_.Clear(); caption_.Clear(); toolTip_.Clear();
            if (target.Control != null)
                target.Control.Visible = true;
            target.Context.Enter();
            BuildMenus();
            return true;
        }

        public LoadedContext FindContext(string key)
        {
            int index;
            if (int.TryParse(key, out index))
                return index >= 1 && index <= Contexts.Count ? Contexts[index - 1] : null;
            return Contexts.FirstOrDefault(c => string.Equals(c.ProgId, key, StringComparison.OrdinalIgnoreCase)
                || string.Equals(c.Context.Name, key, StringComparison.OrdinalIgnoreCase));
        }

        /// <summary>The framework's recent-file items; their tool tip holds the path, opened as command 13001.</summary>
        public const int FirstRecentFile = 37, LastRecentFile = 46, OpenNamedFile = 13001;

        /// <summary>A menu command of the active context, as the menu bar sends it.</summary>
        public void MenuCommand(int id, params object[] arguments)
        {
            if (id >= FirstRecentFile && id <= LastRecentFile && arguments.Length == 0)
            {
                MenuCommand(OpenNamedFile, toolTip_[id]);
                return;
            }
            var args = new object[arguments.Length + 1];
            args[0] = id;
            arguments.CopyTo(args, 1);
            SendToCurrent(MenuItemClickEvent, args);
        }

        public Array SendToCurrent(int eventType, Array args)
        {
            if (Current != null)
                Current.Context.Update(eventType, ref args);
            return args;
        }

        // ---- menus and toolbar, from the layout text of the context's bands ----

        private class Tool
        {
            public int Id;
            public string Name, Caption, SubBand;
            public bool Visible = true, Enabled = true;
        }

        private class Band
        {
            public string Name, Caption;
            public readonly List<Tool> Tools = new List<Tool>();
        }

        /// <summary>Reads band layouts: lines "Band=NAME;Caption=...;Type=..." and "Tool=ID;Name=KEY;Caption=...;SubBand=...".</summary>
        private static List<Band> ParseBands(object layouts)
        {
            var bands = new List<Band>();
            var texts = layouts is string ? new[] { (string)layouts }
                : layouts is Array ? Items((Array)layouts).Select(Convert.ToString).ToArray() : new string[0];
            foreach (string text in texts)
            {
                Band band = null;
                foreach (string line in (text ?? "").Split('\n'))
                {
                    var fields = line.Trim().Split(';').Select(f => f.Split(new[] { '=' }, 2))
                        .Where(f => f.Length == 2).GroupBy(f => f[0].Trim(), StringComparer.OrdinalIgnoreCase)
                        .ToDictionary(g => g.Key, g => g.First()[1], StringComparer.OrdinalIgnoreCase);
                    string value;
                    if (fields.TryGetValue("Band", out value))
                    {
                        band = new Band { Name = value, Caption = fields.TryGetValue("Caption", out value) ? value : band?.Name };
                        bands.Add(band);
                    }
                    else if (band != null && fields.TryGetValue("Tool", out value))
                    {
                        var tool = new Tool();
                        int.TryParse(value, out tool.Id);
                        fields.TryGetValue("Name", out tool.Name);
                        fields.TryGetValue("Caption", out tool.Caption);
                        fields.TryGetValue("SubBand", out tool.SubBand);
                        if (fields.TryGetValue("Visible", out value)) tool.Visible = value != "0";
                        if (fields.TryGetValue("Enabled", out value)) tool.Enabled = value != "0";
                        band.Tools.Add(tool);
                    }
                }
            }
            return bands;
        }

        /// <summary>The framework's own file commands, for a context that brings no menu bands: it shows those it handles through Menu.Visible(id).</summary>
        private static readonly KeyValuePair<int, string>[] FileCommands =
        {
            new KeyValuePair<int, string>(61, "&New"), new KeyValuePair<int, string>(8, "&Open..."),
            new KeyValuePair<int, string>(15, "&Close"), new KeyValuePair<int, string>(50, "Close A&ll"),
            new KeyValuePair<int, string>(9, "&Save"), new KeyValuePair<int, string>(10, "Save &As..."),
            new KeyValuePair<int, string>(78, "&Undo Save"), new KeyValuePair<int, string>(49, "&Import..."),
            new KeyValuePair<int, string>(11, "&Export..."), new KeyValuePair<int, string>(54, "Export to &Database..."),
            new KeyValuePair<int, string>(12, "Page Set&up..."), new KeyValuePair<int, string>(29, "&Print..."),
        };

        private void BuildMenus()
        {
            menuBar_.Items.Clear();
            toolBar_.Items.Clear();
            if (Current == null)
                return;
            var bands = ParseBands(Current.Context.MenuItems);
            if (bands.Count == 0)
            {
                var file = new ToolStripMenuItem("&File");
                foreach (var command in FileCommands.Concat(Enumerable.Range(FirstRecentFile, LastRecentFile - FirstRecentFile + 1)
                    .Select(id => new KeyValuePair<int, string>(id, ""))))
                    file.DropDownItems.Add(MenuItem(new Tool { Id = command.Key, Caption = command.Value, Visible = false }, bands, 0));
                menuBar_.Items.Add(file);
            }
            if (bands.Count > 0)
                foreach (var tool in bands[0].Tools)
                    menuBar_.Items.Add(MenuItem(tool, bands, 0));
            ShowParents();
            var toolbar = ParseBands(Current.Context.ToolBarItems);
            if (toolbar.Count > 0)
                foreach (var tool in toolbar[0].Tools)
                {
                    var button = new ToolStripButton(tool.Caption ?? tool.Name) { Tag = tool.Id };
                    button.Click += (s, e) => MenuCommand(tool.Id);
                    toolBar_.Items.Add(Apply(button, tool));
                }
        }

        private ToolStripMenuItem MenuItem(Tool tool, List<Band> bands, int depth)
        {
            var item = new ToolStripMenuItem(tool.Caption ?? tool.Name) { Tag = tool.Id };
            var sub = string.IsNullOrEmpty(tool.SubBand) || depth > 8 ? null
                : bands.FirstOrDefault(b => string.Equals(b.Name, tool.SubBand, StringComparison.OrdinalIgnoreCase));
            if (sub != null)
                foreach (var child in sub.Tools)
                    item.DropDownItems.Add(MenuItem(child, bands, depth + 1));
            else
                item.Click += (s, e) => MenuCommand(tool.Id);
            Apply(item, tool);
            return item;
        }

        /// <summary>A menu is shown while the context shows any of its items.</summary>
        private void ShowParents()
        {
            foreach (var menu in AllItems(menuBar_.Items).OfType<ToolStripMenuItem>().Reverse())
                if (menu.DropDownItems.Count > 0)
                    menu.Available = menu.DropDownItems.Cast<ToolStripItem>().Any(i => i.Available);
            // Mono's MenuStrip lays out a menu made available again only when asked.
            menuBar_.PerformLayout();
        }

        private ToolStripItem Apply(ToolStripItem item, Tool tool)
        {
            item.Visible = visible_.Has(tool.Id) ? visible_[tool.Id] : tool.Visible;
            item.Enabled = enable_.Has(tool.Id) ? enable_[tool.Id] : tool.Enabled;
            if (caption_.Has(tool.Id)) item.Text = caption_[tool.Id];
            if (toolTip_.Has(tool.Id)) item.ToolTipText = toolTip_[tool.Id];
            var menuItem = item as ToolStripMenuItem;
            if (menuItem != null && checked_.Has(tool.Id)) menuItem.Checked = checked_[tool.Id];
            return item;
        }

        private void ForItems(int id, Action<ToolStripItem> action)
        {
            foreach (ToolStripItem item in AllItems(menuBar_.Items).Concat(toolBar_.Items.Cast<ToolStripItem>()))
                if (item.Tag is int && (int)item.Tag == id)
                    action(item);
        }

        private static IEnumerable<ToolStripItem> AllItems(ToolStripItemCollection items)
        {
            foreach (ToolStripItem item in items)
            {
                yield return item;
                var menu = item as ToolStripMenuItem;
                if (menu != null)
                    foreach (var child in AllItems(menu.DropDownItems))
                        yield return child;
            }
        }

        // ---- IAgtAppContext ----

        public string AppName { get { return "Expert"; } }
        public string AppVersion { get { return typeof(Shell).Assembly.GetName().Version.ToString(); } }
        public string CopyrightInfo { get { return ""; } }
        public int hWnd { get { return Form.Handle.ToInt32(); } }
        public CRegAccess Registry { get; private set; }
        public IAgtUIFWInteraction UIFWInteraction { get { return this; } }
        public object Log { get; set; }
        public object RSManager { get; set; }
        public object SDAL { get; set; }

        /// <summary>Secure mode is the shell setting SecureMode=1; off by default.</summary>
        public bool IsSecureMode { get { return Setting("SecureMode") == "1"; } }

        public object CurrentUserInfo { get { return new UserInfo { UserID = Environment.UserName }; } }

        public object SecCabConfig { get { return new SecuredAreaConfig { SecuredAreaRootDir = Path.Combine(Setting("InstallDirectory"), "SecuredArea") }; } }

        public object CommonFeatures { get { return new Features(); } }

        public class UserInfo { public string UserID { get; set; } }

        public class SecuredAreaConfig { public string SecuredAreaRootDir { get; set; } }

        public class Features { public bool CanOpenManipulatedFile { get { return false; } } }

        public string Setting(string name)
        {
            object value = null;
            Registry.GetValue(name, ref value);
            return Convert.ToString(value);
        }

        public bool IsLocked { get { return lockCount_ > 0; } }

        public void LockApp() { lockCount_++; contextSwitch_.Enabled = false; }

        public void UnlockApp() { if (lockCount_ > 0) lockCount_--; contextSwitch_.Enabled = lockCount_ == 0; }

        /// <summary>A message box; a queued answer presses its button, as in any other modal dialog.</summary>
        public int Msgbox(string prompt, string title = "", AgtMsgBoxStyle style = AgtMsgBoxStyle.vbOKOnly)
        {
            var buttons = (MessageBoxButtons)((int)style & 7);
            var icon = (MessageBoxIcon)((int)style & 0x70);
            return (int)MessageBox.Show(Form, prompt, string.IsNullOrEmpty(title) ? AppName : title, buttons, icon);
        }

        public void Update(int lngCookie, int lngEventType, ref object args)
        {
            AppUpdates.Add(new KeyValuePair<int, object>(lngEventType, Copy(args)));
            string progId;
            LoadedContext target;
            if (Routes.TryGetValue(lngEventType, out progId) && (target = FindContext(progId)) != null && target.Cookie != lngCookie)
            {
                Array routed = args as Array ?? new[] { args };
                target.Context.Update(lngEventType, ref routed);
                args = routed;
            }
        }

        // ---- IAgtUIContainer ----

        public void InvokeUIComp(string progId, object events, object eventparams, AgtUIContainerTypes containerType = AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
        {
            Invocations.Add(new Invocation { ProgId = progId, Events = events, EventParams = eventparams, ContainerType = containerType });
            Array ev = AsArray(events), par = AsArray(eventparams);
            object component = string.IsNullOrEmpty(progId) ? null : Component(progId);
            if (containerType == AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY)
            {
                ShowInBody(component as Control ?? (component == null && string.IsNullOrEmpty(progId) ? null : Placeholder(progId, ev, par)));
                CurrentComponent = component;
            }
            var ui = component as IAgtUIComponent;
            if (ui != null)
            {
                ui.Show();
                ui.OnSelect(null, true, ref ev, ref par);
            }
        }

        public void NotifyUIComp(int lngCookie, int lngEventType, object eventparams)
        {
            Send(CurrentComponent as IAgtUIComponent, lngEventType, eventparams);
        }

        public void SendEventToUIComp(string progId, int lngCookie, int lngEventType, object eventparams)
        {
            object component;
            if (Components.TryGetValue(progId, out component))
                Send(component as IAgtUIComponent, lngEventType, eventparams);
        }

        public void SendEventToAllUIComps(int lngCookie, int lngEventType, object eventparams)
        {
            foreach (object component in Components.Values.ToList())
                Send(component as IAgtUIComponent, lngEventType, eventparams);
        }

        public void PrepareForExitOfCurrentUIComp(ref bool blnCancel)
        {
            var current = CurrentComponent as IAgtUIComponent;
            if (current != null)
                current.OnPrepareForExit(ref blnCancel);
        }

        /// <summary>The component of a ProgId, created and initialised once; null where no assembly holds it.</summary>
        private object Component(string progId)
        {
            object component;
            if (Components.TryGetValue(progId, out component))
                return component;
            try
            {
                component = Microsoft.VisualBasic.Interaction.CreateObject(progId);
            }
            catch (Exception)
            {
                component = null;
            }
            var ui = component as IAgtUIComponent;
            if (ui != null)
                ui.Init(Current != null ? Current.Cookie : 0, this);
            Components[progId] = component;
            return component;
        }

        private static void Send(IAgtUIComponent component, int eventType, object eventparams)
        {
            if (component == null)
                return;
            Array ev = OneBased(eventType), par = OneBased(eventparams);
            component.Update(ref ev, ref par);
        }

        private static Array AsArray(object value)
        {
            return value as Array ?? OneBased(value);
        }

        private static Array OneBased(object value)
        {
            Array array = Array.CreateInstance(typeof(object), new[] { 1 }, new[] { 1 });
            array.SetValue(value, 1);
            return array;
        }

        private void ShowInBody(Control control)
        {
            if (body_.Controls.Count == 1 && body_.Controls[0] == control)
                return;
            foreach (Control old in body_.Controls.Cast<Control>().ToList())
                if (!Components.ContainsValue(old))
                    old.Dispose();
            body_.Controls.Clear();
            if (control == null)
                return;
            control.Dock = DockStyle.Fill;
            body_.Controls.Add(control);
        }

        /// <summary>A plain panel for a UI component that is not part of the project: it names the ProgId and what it was sent.</summary>
        private static Control Placeholder(string progId, Array events, Array eventparams)
        {
            return new TextBox
            {
                Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Both, Name = "placeholder",
                Text = "UI component: " + progId + Environment.NewLine + "events: " + Describe(events)
                    + Environment.NewLine + "parameters: " + Describe(eventparams),
            };
        }

        private static string Describe(object value)
        {
            var array = value as Array;
            if (array == null || value is string)
                return Convert.ToString(value);
            return "(" + string.Join(", ", Items(array).Select(Describe)) + ")";
        }

        /// <summary>The items of any array, one-based ones too (Mono's Cast fails on those).</summary>
        private static IEnumerable<object> Items(Array array)
        {
            foreach (object item in array)
                yield return item;
        }

        // ---- IAgtUIFramework ----

        public void Update(int lngEventType, ref object args)
        {
            FrameworkUpdates.Add(new KeyValuePair<int, object>(lngEventType, Copy(args)));
        }

        /// <summary>What was sent, kept as sent: a context may reuse its array for the next call.</summary>
        private static object Copy(object args)
        {
            var array = args as Array;
            return array != null ? array.Clone() : args;
        }

        // ---- IAgtUIFWInteraction and its bars ----

        public IAgtMenu Menu { get { return this; } }
        public IAgtStatusBar StatusBar { get { return this; } }
        public IAgtProgressBar ProgressBar { get { return this; } }
        public IAgtContextBar ContextBar { get { return this; } }

        AgtMenuItemValues<bool> IAgtMenu.Visible { get { return visible_; } }
        AgtMenuItemValues<bool> IAgtMenu.Enable { get { return enable_; } }
        AgtMenuItemValues<bool> IAgtMenu.Checked { get { return checked_; } }
        AgtMenuItemValues<string> IAgtMenu.Caption { get { return caption_; } }
        AgtMenuItemValues<string> IAgtMenu.ToolTipText { get { return toolTip_; } }

        public string Text { get { return status_.Text; } set { status_.Text = value; } }

        public string InstrumentState { get { return instrumentState_.Text; } set { instrumentState_.Text = value; } }

        public int Min { get { return progressMin_; } set { progressMin_ = value; ShowProgress(); } }

        public int Max { get { return progressMax_; } set { progressMax_ = value; ShowProgress(); } }

        public int Value { get { return progressValue_; } set { progressValue_ = value; ShowProgress(); } }

        private void ShowProgress()
        {
            progress_.Minimum = Math.Min(progressMin_, progressMax_);
            progress_.Maximum = Math.Max(progressMin_, progressMax_);
            progress_.Value = Math.Max(progress_.Minimum, Math.Min(progress_.Maximum, progressValue_));
        }

        public string Context { get { return context_; } set { context_ = value ?? ""; ShowContextBar(); } }

        public string DocumentState { get { return documentState_; } set { documentState_ = value ?? ""; ShowContextBar(); } }

        public void SetEventState(AgtEventLevel level, string text, string toolTip = "", object helpId = null)
        {
            eventText_ = string.IsNullOrEmpty(text) ? "" : level + ": " + text;
            ShowContextBar();
        }

        public void SetChipImage(int chipType, string well, bool blnHighlight = false)
        {
            chipImage_ = chipType == 0 ? "" : "chip " + chipType + (string.IsNullOrWhiteSpace(well) ? "" : ", well " + well.Trim());
            ShowContextBar();
        }

        private void ShowContextBar()
        {
            contextBar_.Text = string.Join("   |   ", new[] { context_, documentState_, eventText_, chipImage_ }.Where(s => s.Length > 0));
        }

        // ---- exit and the command file ----

        private bool terminated_;

        private void Terminate()
        {
            if (terminated_)
                return;
            terminated_ = true;
            foreach (object component in Components.Values)
            {
                var ui = component as IAgtUIComponent;
                if (ui != null)
                    ui.OnExit();
            }
            foreach (var context in Contexts)
                context.Context.Terminate();
            Registry.SaveAll();
        }

        public void RunCommandFile(string file)
        {
            foreach (string line in File.ReadAllLines(file))
            {
                string text = line.Trim();
                if (text.Length == 0 || text.StartsWith("#"))
                    continue;
                Console.WriteLine("shell: " + text);
                try
                {
                    if (!Execute(text))
                        return;
                }
                catch (Exception ex)
                {
                    Console.Error.WriteLine("shell: " + text + ": " + ex.Message);
                    Trace.TraceError(text + ": " + ex);
                }
            }
        }

        /// <summary>Runs one command line; false after "exit".</summary>
        public bool Execute(string line)
        {
            string[] words = line.Split(new[] { ' ' }, StringSplitOptions.RemoveEmptyEntries);
            string rest = words.Length > 1 ? line.Substring(line.IndexOf(words[1], words[0].Length, StringComparison.Ordinal)) : "";
            object[] arguments = words.Skip(2).Cast<object>().ToArray();
            switch (words[0].ToLowerInvariant())
            {
                case "context":
                    var target = FindContext(rest);
                    if (target == null || !SwitchTo(target))
                        throw new InvalidOperationException("cannot switch to context " + rest);
                    break;
                case "menu":
                    MenuCommand(int.Parse(words[1]), arguments);
                    break;
                case "event":
                    SendToCurrent(int.Parse(words[1]), arguments);
                    break;
                case "answer":
                    Stubs.AnswerQueue.Enqueue(rest);
                    break;
                case "wait":
                    var until = DateTime.Now.AddMilliseconds(int.Parse(rest));
                    while (DateTime.Now < until) { Application.DoEvents(); System.Threading.Thread.Sleep(10); }
                    break;
                case "screenshot":
                    Application.DoEvents();
                    using (var bitmap = new Bitmap(Form.Width, Form.Height))
                    {
                        using (var graphics = Graphics.FromImage(bitmap))
                            graphics.CopyFromScreen(Form.Location, Point.Empty, Form.Size);
                        bitmap.Save(rest, ImageFormat.Png);
                    }
                    break;
                case "exit":
                    ExitCode = words.Length > 1 ? int.Parse(words[1]) : 0;
                    Form.Close();
                    return false;
                default:
                    throw new InvalidOperationException("unknown command " + words[0]);
            }
            Application.DoEvents();
            return true;
        }
    }
}
