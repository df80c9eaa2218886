// Stand-in for the file dialog with preview pane (Interop.AgtFileOpenDialog): a WinForms dialog listing the
// files of a folder that fit the filter; selecting a file raises OnFileChange, whose handler writes the preview
// into HTMLDoc, shown beside the list. A queued answer of the shell's answer queue (a path, or "Cancel") answers it.
using System;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text.RegularExpressions;
using System.Windows.Forms;
using Interop.mshtml;

namespace Interop.AgtFileOpenDialog
{
    public delegate void OnFileChangeEventHandler(string strNewFileName);

    public class CAgtFileDialog
    {
        private HTMLDocumentClass htmlDoc = new HTMLDocumentClass();

        /// <summary>Raised when the selected file changes, so that the caller can preview it in HTMLDoc.</summary>
        public event OnFileChangeEventHandler OnFileChange;

        /// <summary>The preview pane's document.</summary>
        public IHTMLDocument2 HTMLDoc { get { return htmlDoc; } }

        public string Title { get; set; }

        /// <summary>WinForms-style filter: "Name (*.a)|*.a|Other (*.b;*.c)|*.b;*.c".</summary>
        public string Filter { get; set; }

        public string InitialDir { get; set; }

        /// <summary>The chosen file after ShowOpen/ShowSave returned True (a default name before ShowSave).</summary>
        public string FileName { get; set; }

        /// <summary>Lets the user choose an existing file. Returns False on cancel.</summary>
        public bool ShowOpen()
        {
            return Show(true);
        }

        /// <summary>Lets the user name a file to write; the first pattern's extension is added when missing.</summary>
        public bool ShowSave()
        {
            return Show(false);
        }

        private bool Show(bool open)
        {
            string answer;
            if (Late.QueuedAnswer(out answer))
            {
                if (answer == null) return false;
                SelectFile(answer);
            }
            else if (!ShowForm(open)) return false;

            if (!open && Path.GetExtension(FileName).Length == 0)
            {
                string ext = Patterns(0).Select(p => Path.GetExtension(p)).FirstOrDefault(e => e.Length > 1 && !e.Contains("*"));
                if (ext != null) FileName += ext;
            }
            return !open || File.Exists(FileName);
        }

        private void SelectFile(string path)
        {
            FileName = Path.GetFullPath(path);
            htmlDoc = new HTMLDocumentClass();
            if (File.Exists(FileName)) OnFileChange?.Invoke(FileName);
        }

        private string[] FilterParts { get { return (Filter ?? "All files (*.*)|*.*").Split('|'); } }

        private string[] Patterns(int index)
        {
            string[] parts = FilterParts;
            return 2 * index + 1 < parts.Length ? parts[2 * index + 1].Split(';').Select(p => p.Trim()).ToArray() : new[] { "*.*" };
        }

        private bool ShowForm(bool open)
        {
            string folder = Directory.Exists(InitialDir ?? "") ? InitialDir : Environment.CurrentDirectory;
            using (var form = new Form { Text = Title ?? (open ? "Open" : "Save As"), Width = 760, Height = 480, StartPosition = FormStartPosition.CenterParent })
            {
                var path = new TextBox { Bounds = new Rectangle(10, 10, 720, 22), Text = folder, Anchor = AnchorStyles.Top | AnchorStyles.Left | AnchorStyles.Right };
                var list = new ListBox { Bounds = new Rectangle(10, 40, 300, 330), Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left };
                var preview = new TextBox { Bounds = new Rectangle(320, 40, 410, 330), Multiline = true, ReadOnly = true, ScrollBars = ScrollBars.Vertical, Anchor = AnchorStyles.Top | AnchorStyles.Bottom | AnchorStyles.Left | AnchorStyles.Right };
                var name = new TextBox { Bounds = new Rectangle(10, 380, 300, 22), Text = open ? "" : Path.GetFileName(FileName ?? ""), Anchor = AnchorStyles.Bottom | AnchorStyles.Left };
                var filter = new ComboBox { Bounds = new Rectangle(320, 380, 250, 22), DropDownStyle = ComboBoxStyle.DropDownList, Anchor = AnchorStyles.Bottom | AnchorStyles.Left };
                var ok = new Button { Text = open ? "Open" : "Save", DialogResult = DialogResult.OK, Bounds = new Rectangle(580, 380, 70, 24), Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(660, 380, 70, 24), Anchor = AnchorStyles.Bottom | AnchorStyles.Right };
                for (int i = 0; i < FilterParts.Length; i += 2) filter.Items.Add(FilterParts[i]);
                filter.SelectedIndex = 0;

                Action fill = () =>
                {
                    list.Items.Clear();
                    if (!Directory.Exists(path.Text)) return;
                    foreach (string dir in Directory.GetDirectories(path.Text).OrderBy(d => d)) list.Items.Add(Path.GetFileName(dir) + Path.DirectorySeparatorChar);
                    foreach (string f in Patterns(filter.SelectedIndex).SelectMany(p => Directory.GetFiles(path.Text, p)).Distinct().OrderBy(f => f))
                        list.Items.Add(Path.GetFileName(f));
                };
                path.Leave += (s, e) => fill();
                filter.SelectedIndexChanged += (s, e) => fill();
                list.SelectedIndexChanged += (s, e) =>
                {
                    string item = list.SelectedItem as string;
                    if (item == null || item.EndsWith(Path.DirectorySeparatorChar.ToString())) return;
                    name.Text = item;
                    SelectFile(Path.Combine(path.Text, item));
                    preview.Text = Regex.Replace((htmlDoc.innerHTML ?? "").Replace("</tr>", "\r\n").Replace("</h3>", "\r\n").Replace("</h2>", "\r\n"), "<[^>]*>", " ");
                };
                list.DoubleClick += (s, e) =>
                {
                    string item = list.SelectedItem as string;
                    if (item != null && item.EndsWith(Path.DirectorySeparatorChar.ToString())) { path.Text = Path.Combine(path.Text, item.TrimEnd(Path.DirectorySeparatorChar)); fill(); }
                };
                fill();
                form.Controls.AddRange(new Control[] { path, list, preview, name, filter, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK || name.Text.Trim().Length == 0) return false;
                FileName = Path.GetFullPath(Path.Combine(path.Text, name.Text.Trim()));
                return true;
            }
        }
    }
}
