// Stand-in for the export libraries (Interop.AgtCellularExport, Interop.AgtMolecularExport): the export dialog
// chooses a folder; the export writes the chip's sample table as a CSV file there and asks the caller
// (IAgtExportCallback.SaveImages) to save the images into files named beside it. A queued answer of the
// shell's answer queue (the folder, or "Cancel") answers the dialog.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;
using System.Windows.Forms;

namespace Interop.AgtCellularExport
{
    public enum enumExportImageType
    {
        eExportImageGel = 1,
        eExportImageElectropherogram = 2,
        eExportImageFluorogram = 3,
        eExportImageDotplot = 4,
        eExportImageHistogram = 5,
    }

    /// <summary>One image to save: its kind, the sample (well index, -1 for the whole chip) and the file to write.</summary>
    public struct ExportImageStructure
    {
        public enumExportImageType eImageType;
        public int lSampleIndex;
        public string strFileName;
    }

    public interface IAgtExportCallback
    {
        void LogEvent(string strDescription, short intLogType = 0);
        void ProgressTask(int Value, int max);
        void SaveImages(ref Array typImgStruct);
    }

    public interface _IAgtExport
    {
        bool Initialize(IAgtExportCallback callback, object appContext, object dc, int hWnd);
        bool ShowExportDialog();
        void DoExport();
    }

    public interface IAgtExport : _IAgtExport
    {
        void DoAutoExport();
    }

    /// <summary>The export of both chip kinds; they differ in the images they ask for.</summary>
    public abstract class ExportBase : IAgtExport
    {
        private IAgtExportCallback callback;
        private object appContext;
        private object dc;
        private string folder;

        protected abstract enumExportImageType[] ChipImages { get; }
        protected abstract enumExportImageType[] SampleImages { get; }

        public bool Initialize(IAgtExportCallback callback, object appContext, object dc, int hWnd)
        {
            this.callback = callback;
            this.appContext = appContext;
            this.dc = dc;
            folder = Late.Registry(Late.TryGet(appContext, "Registry"), "ExportPath");
            if (folder.Length == 0) folder = Path.Combine(Path.GetTempPath(), "Export");
            return callback != null && Late.TryGet(dc, "Chipset") != null;
        }

        /// <summary>Chooses the folder to export into. False on cancel.</summary>
        public bool ShowExportDialog()
        {
            string answer;
            if (!Late.QueuedAnswer(out answer))
                using (var dialog = new FolderBrowserDialog { Description = "Export to folder", SelectedPath = folder })
                    answer = dialog.ShowDialog() == DialogResult.OK ? dialog.SelectedPath : null;
            if (string.IsNullOrEmpty(answer)) return false;
            folder = answer;
            return true;
        }

        public void DoExport()
        {
            Export();
        }

        /// <summary>Exports without a dialog into the registry's ExportPath.</summary>
        public void DoAutoExport()
        {
            Export();
        }

        private void Export()
        {
            Directory.CreateDirectory(folder);
            string name = Path.GetFileNameWithoutExtension(Convert.ToString(Late.TryGet(dc, "FileName") ?? Late.TryGet(Late.TryGet(dc, "AgtVespucciDC"), "FileName") ?? ""));
            if (name.Length == 0) name = "Export";
            var samples = new List<object>();
            foreach (object s in (IEnumerable)Late.Path(dc, "Chipset.Chips.First.Files.First.Samples")) samples.Add(s);
            int steps = samples.Count + 2, step = 0;

            var csv = new StringBuilder("Well,Sample,HasData\r\n");
            foreach (object s in samples)
            {
                csv.Append(Convert.ToInt32(Late.Get(s, "Index")) + 1).Append(',')
                   .Append(Csv(Convert.ToString(Late.Get(s, "Name")))).Append(',')
                   .Append(Convert.ToBoolean(Late.Get(s, "HasData")) ? "yes" : "no").Append("\r\n");
                callback.ProgressTask(++step, steps);
            }
            string table = Path.Combine(folder, name + "_Samples.csv");
            File.WriteAllText(table, csv.ToString());

            var images = new List<ExportImageStructure>();
            foreach (enumExportImageType type in ChipImages)
                images.Add(new ExportImageStructure { eImageType = type, lSampleIndex = -1, strFileName = Path.Combine(folder, name + "_" + Short(type) + ".png") });
            foreach (enumExportImageType type in SampleImages)
                foreach (object s in samples.Where(s => Convert.ToBoolean(Late.Get(s, "HasData"))))
                {
                    int index = Convert.ToInt32(Late.Get(s, "Index"));
                    images.Add(new ExportImageStructure { eImageType = type, lSampleIndex = index, strFileName = Path.Combine(folder, name + "_" + Short(type) + "_" + (index + 1) + ".png") });
                }
            Array structures = images.ToArray();
            if (structures.Length > 0) callback.SaveImages(ref structures);
            callback.ProgressTask(++step, steps);

            callback.LogEvent("Exported " + name + " to " + folder, 1);
            callback.ProgressTask(steps, steps);
        }

        private static string Short(enumExportImageType type)
        {
            return type.ToString().Replace("eExportImage", "");
        }

        private static string Csv(string s)
        {
            return s.IndexOfAny(new[] { ',', '"', '\n' }) < 0 ? s : "\"" + s.Replace("\"", "\"\"") + "\"";
        }
    }

    public class CAgtCellularExport : ExportBase
    {
        protected override enumExportImageType[] ChipImages { get { return new enumExportImageType[0]; } }
        protected override enumExportImageType[] SampleImages { get { return new[] { enumExportImageType.eExportImageDotplot, enumExportImageType.eExportImageHistogram }; } }
    }
}

namespace Interop.AgtMolecularExport
{
    using Interop.AgtCellularExport;

    public class CAgtMolecularExport : ExportBase
    {
        protected override enumExportImageType[] ChipImages { get { return new[] { enumExportImageType.eExportImageGel }; } }
        protected override enumExportImageType[] SampleImages { get { return new[] { enumExportImageType.eExportImageElectropherogram }; } }
    }
}
