// Stand-in for DevExpress.Utils: appearances (font and colours of tree cells) and the tool-tip controller that asks
// its handlers, as the mouse moves over a control, for the text to show.
using System;
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace DevExpress.Utils
{
    /// <summary>
    /// Appearances, and a tool-tip controller that asks GetActiveObjectInfo handlers, on each mouse
    /// move over a control, for the text its WinForms ToolTip shows.
    /// </summary>
    public class AppearanceOptions
    {
        public bool UseBackColor { get; set; }
        public bool UseForeColor { get; set; }
    }

    public class AppearanceObject
    {
        public Font Font { get; set; }
        /// <summary>
        /// Setting a colour here leaves the matching Options flag false, unlike DevExpress, which
        /// turns that flag on when the colour is assigned.
        /// </summary>
        public Color ForeColor { get; set; }
        public Color BackColor { get; set; }
        public Color BackColor2 { get; set; }
        public AppearanceOptions Options { get; } = new AppearanceOptions();
    }

    public class ToolTipControlInfo
    {
        public ToolTipControlInfo(object obj, string text)
        {
            Object = obj;
            Text = text;
        }

        public object Object { get; }
        public string Text { get; set; }
    }

    public class ToolTipControllerGetActiveObjectInfoEventArgs : EventArgs
    {
        public ToolTipControllerGetActiveObjectInfoEventArgs(Control control, Point position)
        {
            SelectedControl = control;
            ControlMousePosition = position;
        }

        public Control SelectedControl { get; }
        public Point ControlMousePosition { get; }
        public ToolTipControlInfo Info { get; set; }
    }

    public delegate void ToolTipControllerGetActiveObjectInfoEventHandler(object sender, ToolTipControllerGetActiveObjectInfoEventArgs e);

    public class ToolTipController : Component
    {
        private readonly ToolTip tip_ = new ToolTip();
        private object shown_;

        public event ToolTipControllerGetActiveObjectInfoEventHandler GetActiveObjectInfo;

        public ToolTipController(IContainer container)
        {
            container?.Add(this);
        }

        public int ReshowDelay
        {
            get { return tip_.ReshowDelay; }
            set { tip_.ReshowDelay = value; }
        }

        // Shows the text that the handlers give for the object under the mouse, until the mouse leaves that object.
        internal void Attach(Control control)
        {
            control.MouseMove += (s, e) =>
            {
                var args = new ToolTipControllerGetActiveObjectInfoEventArgs(control, e.Location);
                GetActiveObjectInfo?.Invoke(this, args);
                var obj = args.Info?.Object;
                if (Equals(obj, shown_))
                    return;
                shown_ = obj;
                if (obj == null || string.IsNullOrEmpty(args.Info.Text))
                    tip_.Hide(control);
                else
                    tip_.Show(args.Info.Text, control, e.Location.X + 12, e.Location.Y + 16);
            };
            control.MouseLeave += (s, e) =>
            {
                shown_ = null;
                tip_.Hide(control);
            };
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing)
                tip_.Dispose();
            base.Dispose(disposing);
        }
    }
}
