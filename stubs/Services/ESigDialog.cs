// Stand-in for the electronic signature dialog (Interop.AgtESigDialog): asks for a user and a password and
// signs as the current user; there is no password store, so any non-empty password of the current user signs.
// A queued answer of the shell's answer queue ("user;password;comment" or "Cancel") answers the dialog without a click.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows.Forms;
using System.Xml;
using Interop.msxml4;

namespace Interop.AgtESigDialog
{
    /// <summary>What a signature means when the caller gives no text of its own.</summary>
    public enum ESIG_MEANING
    {
        ESIG_MEANING_STARTRUN_COMPLETE = 1,
        PerformValidation = 2,
        AbortValidation = 3,
    }

    /// <summary>Workflow signatures: approve moves the file to the next workflow level, reject back to the first, revoke to the previous.</summary>
    public enum WF_ESIG_MEANING
    {
        WF_ESIG_APPROVE = 1,
        WF_ESIG_REJECT = 2,
        WF_ESIG_REVOKE = 3,
    }

    [ComImport, Guid("3F0B6E7A-7C1D-4B55-A6E2-5C0E9D4B8A21"), CoClass(typeof(CAgtESigDialogClass))]
    public interface CAgtESigDialog
    {
        void Init(object registry);
        bool Show(IXMLDOMNode changes, object userInfo, ref IXMLDOMNode signature, ESIG_MEANING meaning = 0, bool readOnly = false);
        bool ShowWFSignDlg(object userInfo, object sdal, object dc, WF_ESIG_MEANING meaning, int clientId);
        IXMLDOMNode GetSignature(object userInfo, string meaning, string comment);
    }

    public class CAgtESigDialogClass : CAgtESigDialog
    {
        private object registry;
        private string lastComment = "";

        public void Init(object registry)
        {
            this.registry = registry;
        }

        /// <summary>Asks for a signature of the changes; on success the signature node is handed back.</summary>
        public bool Show(IXMLDOMNode changes, object userInfo, ref IXMLDOMNode signature, ESIG_MEANING meaning = 0, bool readOnly = false)
        {
            string text = MeaningText(meaning);
            string changesText = changes == null ? "" : changes.text;
            if (!Ask(Late.UserId(userInfo), text, changesText)) return false;
            signature = GetSignature(userInfo, text, lastComment);
            return true;
        }

        /// <summary>Asks for a workflow signature and moves the container's method to its new workflow level.</summary>
        public bool ShowWFSignDlg(object userInfo, object sdal, object dc, WF_ESIG_MEANING meaning, int clientId)
        {
            object method = Late.Get(Late.Get(dc, "Chipset"), "Method");
            var ids = new List<string>();
            foreach (object level in (System.Collections.IEnumerable)Late.Get(Late.Get(method, "Workflow"), "WorkflowLevels"))
                ids.Add(Convert.ToString(Late.Get(level, "ID")));
            int current = ids.IndexOf(Convert.ToString(Late.Get(method, "CurrentWorkflowLevelID")));
            int next = meaning == WF_ESIG_MEANING.WF_ESIG_APPROVE ? current + 1 : meaning == WF_ESIG_MEANING.WF_ESIG_REJECT ? 0 : current - 1;
            if (ids.Count == 0 || next < 0 || next >= ids.Count || next == current) return false;
            if (!Ask(Late.UserId(userInfo), meaning.ToString().Replace("WF_ESIG_", "Workflow ").ToLowerInvariant(),
                "Workflow level " + ids[Math.Max(current, 0)] + " -> " + ids[next])) return false;
            Late.Set(method, "CurrentWorkflowLevelID", ids[next]);
            return true;
        }

        /// <summary>A signature of the current user with the given meaning and comment, without asking.</summary>
        public IXMLDOMNode GetSignature(object userInfo, string meaning, string comment)
        {
            var doc = new XmlDocument();
            XmlElement sig = doc.CreateElement("Signature");
            doc.AppendChild(sig);
            sig.AppendChild(doc.CreateElement("UserID")).InnerText = Late.UserId(userInfo);
            sig.AppendChild(doc.CreateElement("ComputerName")).InnerText = Environment.MachineName;
            sig.AppendChild(doc.CreateElement("DateTime")).InnerText = DateTime.Now.ToString("s");
            sig.AppendChild(doc.CreateElement("Meaning")).InnerText = meaning ?? "";
            sig.AppendChild(doc.CreateElement("Comment")).InnerText = comment ?? "";
            return XmlNodes.ToDom(sig);
        }

        private static string MeaningText(ESIG_MEANING meaning)
        {
            switch (meaning)
            {
                case ESIG_MEANING.ESIG_MEANING_STARTRUN_COMPLETE: return "Run started";
                case ESIG_MEANING.PerformValidation: return "Verification started";
                case ESIG_MEANING.AbortValidation: return "Verification aborted";
                default: return "Changes saved";
            }
        }

        // The answer (queued, else the dialog) signs only as the current user with a password.
        private bool Ask(string currentUser, string meaning, string details)
        {
            string queued;
            string[] answer = Late.QueuedAnswer(out queued)
                ? (queued == null ? null : (queued + ";;").Split(';').Take(3).ToArray())
                : ShowForm(currentUser, meaning, details);
            if (answer == null) return false;
            lastComment = answer[2];
            return string.Equals(answer[0], currentUser, StringComparison.OrdinalIgnoreCase) && answer[1].Length > 0;
        }

        private static string[] ShowForm(string currentUser, string meaning, string details)
        {
            using (var form = new Form { Text = "Electronic Signature", Width = 460, Height = 380, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent })
            {
                var info = new TextBox { Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Bounds = new Rectangle(10, 10, 425, 120), Text = "Meaning: " + meaning + Environment.NewLine + details };
                var user = new TextBox { Bounds = new Rectangle(110, 140, 325, 22), Text = currentUser };
                var password = new TextBox { Bounds = new Rectangle(110, 170, 325, 22), UseSystemPasswordChar = true };
                var comment = new TextBox { Bounds = new Rectangle(110, 200, 325, 60), Multiline = true };
                var ok = new Button { Text = "Sign", DialogResult = DialogResult.OK, Bounds = new Rectangle(270, 300, 80, 26) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(355, 300, 80, 26) };
                form.Controls.AddRange(new Control[] { info, user, password, comment, ok, cancel,
                    new Label { Text = "User:", Bounds = new Rectangle(10, 143, 95, 20) },
                    new Label { Text = "Password:", Bounds = new Rectangle(10, 173, 95, 20) },
                    new Label { Text = "Comment:", Bounds = new Rectangle(10, 203, 95, 20) } });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK) return null;
                return new[] { user.Text, password.Text, comment.Text };
            }
        }
    }
}
