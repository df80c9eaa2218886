// Stand-in for the control-array base of Microsoft.VisualBasic.Compatibility (absent from Mono): a VB6
// control array. Controls are registered under an index (SetIndex, by the designer); Load(i) makes a new,
// hidden control of the array's type beside the lowest-indexed one, with its place, size, font, colours and
// text; each control's events are hooked once through the derived class's HookUpControlEvents.
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Windows.Forms;
using Microsoft.VisualBasic;

namespace Microsoft.VisualBasic.Compatibility.VB6
{
    public abstract class BaseControlArray : Component, ISupportInitialize
    {
        private readonly SortedDictionary<short, Control> controls_ = new SortedDictionary<short, Control>();
        private bool initializing_;

        protected BaseControlArray()
        {
        }

        protected BaseControlArray(IContainer Container)
        {
            Container.Add(this);
        }

        /// <summary>The type of the array's controls (made by Load).</summary>
        protected abstract Type GetControlInstanceType();

        /// <summary>Connects the events of one control of the array to the array's events.</summary>
        protected abstract void HookUpControlEvents(object o);

        /// <summary>The control at Index (late-bound, so its own members can be reached).</summary>
        public object this[short Index]
        {
            get
            {
                Control control;
                if (!controls_.TryGetValue(Index, out control)) Information.Err().Raise(340, "VB6", "Control array element does not exist");
                return control;
            }
        }

        public short GetIndex(Control o)
        {
            foreach (KeyValuePair<short, Control> entry in controls_)
                if (entry.Value == o) return entry.Key;
            return -1;
        }

        public void SetIndex(Control o, short Index)
        {
            controls_[Index] = o;
            if (!initializing_) HookUpControlEvents(o);
        }

        /// <summary>Makes element Index as a hidden copy of the lowest element, in the same container.</summary>
        public void Load(short Index)
        {
            if (controls_.ContainsKey(Index)) Information.Err().Raise(360, "VB6", "Object already loaded");
            Control template = null;
            foreach (Control first in controls_.Values)
            {
                template = first;
                break;
            }
            var control = (Control)Activator.CreateInstance(GetControlInstanceType());
            if (template != null)
            {
                control.Bounds = template.Bounds;
                control.Font = template.Font;
                control.ForeColor = template.ForeColor;
                control.BackColor = template.BackColor;
                control.Anchor = template.Anchor;
                control.Enabled = template.Enabled;
                control.Text = template.Text;
            }
            control.Visible = false;
            if (template != null && template.Parent != null) template.Parent.Controls.Add(control);
            SetIndex(control, Index);
        }

        public void BeginInit()
        {
            initializing_ = true;
        }

        public void EndInit()
        {
            initializing_ = false;
            foreach (Control control in controls_.Values) HookUpControlEvents(control);
        }
    }
}
