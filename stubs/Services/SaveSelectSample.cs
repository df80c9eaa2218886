// Stand-in for the "save selected samples" library (Interop.AgtSaveSelectSample): asks which samples of a chip
// data file to keep and writes a copy of the file with only those samples. A queued answer of the shell's answer
// queue ("target file;wells", wells 1-based and comma-separated, empty for all; or "Cancel") answers the dialog.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Windows.Forms;
using System.Xml;

namespace Interop.AgtSaveSelectSample
{
    public class SaveSelSample
    {
        /// <summary>Writes the chosen samples of the chip set's file to a new file. False on cancel or without a file.</summary>
        public bool SaveSelectSample2(object chipset, string helpFile, object appContext)
        {
            string source = Convert.ToString(Late.TryGet(chipset, "FileName") ?? "");
            if (source.Length == 0 || !File.Exists(source)) return false;
            var samples = new List<KeyValuePair<int, string>>();
            foreach (object s in (IEnumerable)Late.Path(chipset, "Chips.First.Files.First.Samples"))
                samples.Add(new KeyValuePair<int, string>(Convert.ToInt32(Late.Get(s, "Index")), Convert.ToString(Late.Get(s, "Name"))));
            string target = Path.Combine(Path.GetDirectoryName(source), Path.GetFileNameWithoutExtension(source) + "_selected" + Path.GetExtension(source));

            string answer;
            HashSet<int> keep;
            if (Late.QueuedAnswer(out answer))
            {
                if (answer == null) return false;
                string[] parts = (answer + ";").Split(';');
                target = parts[0].Trim();
                keep = new HashSet<int>(parts[1].Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries).Select(w => int.Parse(w.Trim()) - 1));
                if (keep.Count == 0) keep = new HashSet<int>(samples.Select(s => s.Key));
            }
            else if ((keep = Ask(samples, ref target)) == null) return false;

            byte[] bytes = File.ReadAllBytes(source);
            bool gzip = bytes.Length > 2 && bytes[0] == 0x1f && bytes[1] == 0x8b;
            var doc = new XmlDocument();
            doc.LoadXml(Interop.AgtDataAccess.DCFile.ReadXml(source));
            foreach (XmlElement sample in doc.SelectNodes("//Samples/Sample").OfType<XmlElement>().ToList())
            {
                int index;
                if (int.TryParse(sample.GetAttribute("Index"), out index) && !keep.Contains(index)) sample.ParentNode.RemoveChild(sample);
            }
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(target)));
            using (Stream stream = File.Create(target))
            using (Stream output = gzip ? new GZipStream(stream, CompressionMode.Compress) : stream)
                doc.Save(output);
            return true;
        }

        private static HashSet<int> Ask(List<KeyValuePair<int, string>> samples, ref string target)
        {
            using (var form = new Form { Text = "Save Selected Samples", Width = 420, Height = 400, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent })
            {
                var list = new CheckedListBox { Bounds = new Rectangle(10, 10, 385, 270), CheckOnClick = true };
                foreach (KeyValuePair<int, string> s in samples) list.Items.Add((s.Key + 1) + ": " + s.Value, true);
                var file = new TextBox { Bounds = new Rectangle(10, 290, 385, 22), Text = target };
                var ok = new Button { Text = "Save", DialogResult = DialogResult.OK, Bounds = new Rectangle(235, 325, 75, 24) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(320, 325, 75, 24) };
                form.Controls.AddRange(new Control[] { list, file, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                if (form.ShowDialog() != DialogResult.OK || list.CheckedIndices.Count == 0 || file.Text.Trim().Length == 0) return null;
                target = file.Text.Trim();
                return new HashSet<int>(list.CheckedIndices.Cast<int>().Select(i => samples[i].Key));
            }
        }
    }
}
