// Plain stand-in for the HTML help ActiveX control (AxInterop.hpchtmlhelp.AxHtmlHelpControl), which cannot be
// hosted under Mono: an invisible WinForms control that keeps the help file and topic that the contexts set
// and read back. It shows no help.
using System.ComponentModel;
using System.Windows.Forms;

namespace AxInterop.hpchtmlhelp
{
    public class AxHtmlHelpControl : Control, ISupportInitialize
    {
        public AxHtmlHelpControl()
        {
            Visible = false;
        }

        /// <summary>The designer's saved state of the ActiveX control; kept, not used.</summary>
        [Browsable(false), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
        public AxHost.State OcxState { get; set; }

        public string HelpFile { get; set; }

        public string HelpTopic { get; set; }

        public void BeginInit()
        {
        }

        public void EndInit()
        {
        }
    }
}
