// Stand-in for the report manager (Interop.AgtReportManager): asks the caller's IAgtReporterCallBack for the
// report's properties, samples, tables and images and writes the report as an HTML file (print) or a PDF
// file (GeneratePDF) in the registry's PDFDir folder. A queued answer of the shell's answer queue answers the
// print dialog (the output file, or "Cancel") and the page setup ("Portrait", "Landscape" or "Cancel").
using System;
using System.Collections.Generic;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Linq;
using System.Runtime.InteropServices;
using System.Text;
using System.Windows.Forms;
using Interop.AgtDiagDCCont;

namespace Interop.AgtReportManager
{
    public enum enumUIComponentImageType
    {
        eAgtReportChipSummaryCtrl = 1,
        eAgtReportGelCtrl = 2,
        eAgtReportEPGCtrl = 3,
        eAgtReportDotPlotCtrl = 4,
        eAgtReportHistoCtrl = 5,
        eCustomImage1 = 20,
    }

    public enum enumUIComponentTableType
    {
        eAgtReportChipSummaryTable = 1,
        eAgtReportAssayPropertiesTable = 2,
        eAgtReportEPGPeakTable = 3,
        eAgtReportOutRangeMarkerTable = 4,
        eAgtReportHistogramTable = 5,
        eAgtReportChipLogbookTable = 6,
        eAgtReportAssayLogbookTable = 7,
        eAgtReportMachineLogbookTable = 8,
        eValidationResultSummaryTable = 20,
        eTestGeneralTable = 21,
        eTestDetailSpecTable = 22,
        eTestDetailLimitsTable = 23,
        eTestDetailRequirementsTable = 24,
        eTestDetailExecutionTable = 25,
        eTestDetailExecutionDetailTable = 26,
        eValidationLogTable = 27,
    }

    /// <summary>What the report manager asks of the program that prints.</summary>
    public interface _IAgtReporterCallBack
    {
        object GetDC();
        int GetTests(ref Array objVarTestArray);
        void LogEvent(string strDescription, short intLogType = 0);
        VBRUN.PropertyBag ReadProperties { get; }
        void ReportStart();
        void ReportEnd();
        bool GetImages(enumUIComponentImageType eImageType, ref Array objVarImageArray, bool blnAsInGridMode);
        short GetSamplesRun(ref Array bSamplesRun);
        bool GetTables(enumUIComponentTableType eTableType, ref Array objVarTableArray, [Optional, DefaultParameterValue(false)] ref bool bExcludeMarker);
        object GetValue(string strAccessString);
        void ProgressTask(int Value, int Max);
    }

    public interface IAgtReporterCallBack : _IAgtReporterCallBack
    {
    }

    /// <summary>A table the callback fills: column properties, rows (cells joined by CELLSEPERATOR) and pictures.</summary>
    public class CReportTableData
    {
        public string CELLSEPERATOR { get { return "\t"; } }
        public enumUIComponentTableType TableType { get; set; }
        public QualificationType_Constants ValidationQualType { get; set; }
        public AssayClassType_Constants ValidationAssayType { get; set; }
        public int ValidationTestId { get; set; }
        public int ValidationExecRunNo { get; set; }

        internal string[] Columns = new string[0];
        internal short[] ColumnProperties = new short[0];
        internal string[] Rows = new string[0];
        internal object[] Pictures = new object[0];

        /// <summary>Column names, kinds (1: the cell holds an index into the pictures), widths and alignments.</summary>
        public void SetColumnProperties(Array names, Array properties, Array widths, Array alignments)
        {
            Columns = names == null ? new string[0] : names.Cast<object>().Select(Convert.ToString).ToArray();
            ColumnProperties = properties == null ? new short[0] : properties.Cast<object>().Select(Convert.ToInt16).ToArray();
        }

        public void SetRowData(Array rows, Array cellProperties)
        {
            Rows = rows == null ? new string[0] : rows.Cast<object>().Select(Convert.ToString).ToArray();
        }

        public void SetPictures(Array pictures)
        {
            Pictures = pictures == null ? new object[0] : pictures.Cast<object>().ToArray();
        }
    }

    /// <summary>An image the callback draws: Tag names it ("test,execution" for verification signals), Width/Height in twips.</summary>
    public class CReportPicture
    {
        public string Tag { get; set; }
        public int Width { get; set; }
        public int Height { get; set; }
        public object Picture { get; set; }
    }

    [ComImport, Guid("9B2D54E1-0C3A-4E3F-8F5B-2A7D6C1E9F31"), CoClass(typeof(CAgtReportManagerClass))]
    public interface CAgtReportManager
    {
        void Initialize(object callback, object registry);
        void PageSetup(int hWnd);
        void ShowPrintDialog(string fileName, bool hasData);
        void ShowValidationPrintDialog(string fileName);
        void AutoPrint(string fileName);
        bool GeneratePDF(string fileName, ref string pdfPath);
    }

    public class CAgtReportManagerClass : CAgtReportManager
    {
        private static readonly string[] DataProperties = { "ProductInfo", "ProductVersion", "CopyrightInfo", "AssayClass", "AssayType",
            "LadderId", "SmearSpecified", "StandardCurve", "CalibrationAnalysis", "DataFileType", "FileType", "DataFileVersion",
            "AssayTableDetails" };
        private static readonly string[] ValidationProperties = { "ProductInfo", "ProductVersion", "CopyrightInfo", "Overall_Validation_Status",
            "Overall_Validation_Result", "Overall_IQSW_result", "Overall_IQHW_result", "Overall_OQSW_result", "Overall_OQHW_result",
            "Total_IQSW_tests", "Total_IQHW_tests", "Total_OQSW_tests", "Total_OQHW_tests", "Overall_OQSW_Other_result",
            "Overall_OQSW_ACE_DNA_result", "Overall_OQSW_ACE_RNA_result", "Overall_OQSW_Protein_result", "Overall_OQSW_Other_Molecules_result",
            "Overall_OQSW_Cells_result", "Overall_OQSW_Mdx_result", "Total_OQSW_Other_tests", "Total_OQSW_ACE_DNA_tests",
            "Total_OQSW_ACE_RNA_tests", "Total_OQSW_Protein_tests", "Total_OQSW_Other_Molecules_tests", "Total_OQSW_Cells_tests",
            "Total_OQSW_Mdx_tests" };

        private IAgtReporterCallBack callback;
        private object registry;

        public void Initialize(object callback, object registry)
        {
            this.callback = callback as IAgtReporterCallBack;
            this.registry = registry;
        }

        /// <summary>Chooses the page orientation of the reports; kept in the registry's ReportOrientation.</summary>
        public void PageSetup(int hWnd)
        {
            string current = Late.Registry(registry, "ReportOrientation");
            string answer = Ask(() => Choose("Page Setup", new[] { "Portrait", "Landscape" }, current == "Landscape" ? 1 : 0));
            if (answer != null && registry != null) Late.Call(registry, "SetValue", "ReportOrientation", answer);
        }

        public void ShowPrintDialog(string fileName, bool hasData)
        {
            PrintWithDialog(fileName, false);
        }

        public void ShowValidationPrintDialog(string fileName)
        {
            PrintWithDialog(fileName, true);
        }

        /// <summary>Prints without a dialog to the default output file.</summary>
        public void AutoPrint(string fileName)
        {
            WriteHtml(Build(fileName, false), DefaultOutput(fileName, ".html"));
        }

        /// <summary>Writes the report of fileName as a PDF in PDFDir; pdfPath receives its path.</summary>
        public bool GeneratePDF(string fileName, ref string pdfPath)
        {
            string path = DefaultOutput(fileName, ".pdf");
            WritePdf(Build(fileName, false), path);
            pdfPath = path;
            return true;
        }

        private void PrintWithDialog(string fileName, bool validation)
        {
            string target = Ask(() => ChooseFile(DefaultOutput(fileName, ".html")));
            if (target == null) return;
            WriteHtml(Build(fileName, validation), target);
        }

        private string DefaultOutput(string fileName, string extension)
        {
            string folder = Late.Registry(registry, "PDFDir");
            if (folder.Length == 0) folder = Path.Combine(Path.GetTempPath(), "Reports");
            Directory.CreateDirectory(folder);
            return Path.Combine(folder, Path.GetFileNameWithoutExtension(fileName ?? "report") + extension);
        }

        private static string Ask(Func<string> dialog)
        {
            string answer;
            return Late.QueuedAnswer(out answer) ? answer : dialog();
        }

        // ---- the report: a list of blocks (heading, key/value rows, tables, images) ----

        private class Block
        {
            public string Heading;
            public List<string[]> Rows = new List<string[]>();
            public string[] Columns;
            public Image Image;
        }

        private List<Block> Build(string fileName, bool validation)
        {
            if (callback == null) throw new InvalidOperationException("Initialize the report manager with a callback before printing.");
            var blocks = new List<Block>();
            int steps = validation ? 4 : 5, step = 0;
            callback.ReportStart();
            try
            {
                var title = new Block { Heading = "Report: " + Path.GetFileName(fileName) };
                title.Rows.Add(new[] { "File", fileName ?? "" });
                title.Rows.Add(new[] { "Printed", DateTime.Now.ToString("yyyy-MM-dd HH:mm:ss") });
                VBRUN.PropertyBag bag = callback.ReadProperties;
                if (bag != null)
                    foreach (string name in validation ? ValidationProperties : DataProperties)
                    {
                        object value = bag.ReadProperty(name, null);
                        if (value != null) title.Rows.Add(new[] { name, Convert.ToString(value) });
                    }
                blocks.Add(title);
                callback.ProgressTask(++step, steps);

                if (validation) BuildValidation(blocks, ref step, steps);
                else BuildData(blocks, ref step, steps);
                if (step < steps) callback.ProgressTask(steps, steps);
            }
            finally
            {
                callback.ReportEnd();
            }
            callback.LogEvent("Report of " + Path.GetFileName(fileName) + " printed.", 1);
            return blocks;
        }

        // The assay's values, read through the callback's GetValue with the container's access strings.
        private static readonly string[][] AssayValues = {
            new[] { "Assay", "Chipset/Chips/Chip/AssayHeader/@Title" }, new[] { "Assay class", "Chipset/Chips/Chip/AssayHeader/@Class" },
            new[] { "Assay subclass", "Chipset/Chips/Chip/AssayHeader/@SubClass" }, new[] { "Chip type", "Chipset/Chips/Chip/AssayHeader/@Type" } };

        private void BuildData(List<Block> blocks, ref int step, int steps)
        {
            var assay = new Block { Heading = "Assay" };
            foreach (string[] v in AssayValues)
            {
                object value = callback.GetValue(v[1]);
                if (value != null && Convert.ToString(value).Length > 0) assay.Rows.Add(new[] { v[0], Convert.ToString(value) });
            }
            if (assay.Rows.Count > 0) blocks.Add(assay);

            Array run = new bool[0];
            short count = callback.GetSamplesRun(ref run);
            var samples = new Block { Heading = "Samples (" + count + " with data)", Columns = new[] { "Well", "Sample", "Data" } };
            object dc = callback.GetDC();
            var names = new Dictionary<int, string>();
            if (dc != null)
                foreach (object sample in (System.Collections.IEnumerable)Late.Path(dc, "Chipset.Chips.First.Files.First.Samples"))
                    names[Convert.ToInt32(Late.Get(sample, "Index"))] = Convert.ToString(Late.Get(sample, "Name"));
            for (int i = 0; i < run.Length; i++)
            {
                string name;
                names.TryGetValue(i, out name);
                samples.Rows.Add(new[] { (i + 1).ToString(), name ?? "", Convert.ToBoolean(run.GetValue(i)) ? "yes" : "no" });
            }
            blocks.Add(samples);
            callback.ProgressTask(++step, steps);

            foreach (enumUIComponentTableType type in new[] { enumUIComponentTableType.eAgtReportChipSummaryTable,
                enumUIComponentTableType.eAgtReportAssayPropertiesTable, enumUIComponentTableType.eAgtReportEPGPeakTable,
                enumUIComponentTableType.eAgtReportChipLogbookTable })
                AddTables(blocks, type, new CReportTableData { TableType = type });
            callback.ProgressTask(++step, steps);

            foreach (enumUIComponentImageType type in new[] { enumUIComponentImageType.eAgtReportChipSummaryCtrl,
                enumUIComponentImageType.eAgtReportGelCtrl, enumUIComponentImageType.eAgtReportEPGCtrl })
                AddImages(blocks, type, new CReportPicture { Tag = type.ToString(), Width = 9000, Height = 4500 });
            callback.ProgressTask(++step, steps);
        }

        private void BuildValidation(List<Block> blocks, ref int step, int steps)
        {
            AddTables(blocks, enumUIComponentTableType.eValidationResultSummaryTable,
                new CReportTableData { TableType = enumUIComponentTableType.eValidationResultSummaryTable });
            callback.ProgressTask(++step, steps);

            var dc = callback.GetDC() as IAgtVespucciDiagDC;
            if (dc == null) return;
            var tests = dc.TestSet.Tests.Cast<ITest>().Where(t => t.Results.Count > 0).ToList();
            foreach (var group in tests.GroupBy(t => new { t.Qualification, t.AssayClass }))
                AddTables(blocks, enumUIComponentTableType.eTestGeneralTable, new CReportTableData
                {
                    TableType = enumUIComponentTableType.eTestGeneralTable,
                    ValidationQualType = group.Key.Qualification,
                    ValidationAssayType = group.Key.AssayClass,
                });
            callback.ProgressTask(++step, steps);

            foreach (ITest test in tests)
            {
                var details = new List<CReportTableData>();
                foreach (enumUIComponentTableType type in new[] { enumUIComponentTableType.eTestDetailSpecTable,
                    enumUIComponentTableType.eTestDetailLimitsTable, enumUIComponentTableType.eTestDetailRequirementsTable,
                    enumUIComponentTableType.eTestDetailExecutionTable })
                    details.Add(new CReportTableData { TableType = type, ValidationTestId = test.ID });
                for (int run = 0; run < test.Results.Count; run++)
                    details.Add(new CReportTableData { TableType = enumUIComponentTableType.eTestDetailExecutionDetailTable, ValidationTestId = test.ID, ValidationExecRunNo = run });
                AddTables(blocks, enumUIComponentTableType.eTestDetailSpecTable, details.ToArray());
                AddImages(blocks, enumUIComponentImageType.eCustomImage1, Enumerable.Range(0, test.Results.Count)
                    .Select(run => new CReportPicture { Tag = test.ID + "," + run, Width = 9000, Height = 4500 }).ToArray());
            }
            AddTables(blocks, enumUIComponentTableType.eValidationLogTable, new CReportTableData { TableType = enumUIComponentTableType.eValidationLogTable });
            callback.ProgressTask(++step, steps);
        }

        // The tables go to the callback as element 0 of the array: an array of the tables to fill.
        private void AddTables(List<Block> blocks, enumUIComponentTableType type, params CReportTableData[] tables)
        {
            Array args = new object[] { tables.Cast<object>().ToArray() };
            bool excludeMarker = false;
            if (!callback.GetTables(type, ref args, ref excludeMarker)) return;
            foreach (CReportTableData t in tables)
            {
                if (t.Rows.Length == 0) continue;
                var block = new Block { Heading = t.TableType.ToString().Replace("eAgtReport", "").Replace("eTestDetail", "Test ").Replace("eTest", "Test ")
                    + (t.ValidationTestId != 0 ? " (test " + t.ValidationTestId + ")" : ""), Columns = t.Columns };
                foreach (string row in t.Rows)
                {
                    string[] cells = row.Split(new[] { t.CELLSEPERATOR }, StringSplitOptions.None);
                    for (int c = 0; c < cells.Length && c < t.ColumnProperties.Length; c++)
                    {
                        int index;
                        if (t.ColumnProperties[c] == 1 && int.TryParse(cells[c], out index) && index >= 0 && index < t.Pictures.Length && t.Pictures[index] is Image)
                            cells[c] = "[image " + index + "]";
                    }
                    block.Rows.Add(cells);
                }
                blocks.Add(block);
            }
        }

        // The pictures go to the callback as element 0 of the array; each drawn Picture that is an Image is printed.
        private void AddImages(List<Block> blocks, enumUIComponentImageType type, params CReportPicture[] pictures)
        {
            Array args = new object[] { pictures.Cast<object>().ToArray() };
            if (!callback.GetImages(type, ref args, false)) return;
            foreach (CReportPicture p in pictures)
                if (p.Picture is Image) blocks.Add(new Block { Heading = "Image " + p.Tag, Image = (Image)p.Picture });
        }

        // ---- writers ----

        private static void WriteHtml(List<Block> blocks, string path)
        {
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
            var html = new StringBuilder("<html><head><meta charset=\"utf-8\"/><title>Report</title></head><body>");
            int images = 0;
            foreach (Block b in blocks)
            {
                html.Append(b == blocks[0] ? "<h1>" : "<h2>").Append(Enc(b.Heading)).Append(b == blocks[0] ? "</h1>" : "</h2>");
                if (b.Image != null)
                {
                    string file = Path.GetFileNameWithoutExtension(path) + "_" + (++images) + ".png";
                    b.Image.Save(Path.Combine(Path.GetDirectoryName(Path.GetFullPath(path)), file), ImageFormat.Png);
                    html.Append("<img src=\"").Append(Enc(file)).Append("\"/>");
                    continue;
                }
                html.Append("<table border=\"1\">");
                if (b.Columns != null) html.Append("<tr>").Append(string.Concat(b.Columns.Select(c => "<th>" + Enc(c) + "</th>"))).Append("</tr>");
                foreach (string[] row in b.Rows) html.Append("<tr>").Append(string.Concat(row.Select(c => "<td>" + Enc(c) + "</td>"))).Append("</tr>");
                html.Append("</table>");
            }
            File.WriteAllText(path, html.Append("</body></html>").ToString());
        }

        private static string Enc(string s)
        {
            return System.Net.WebUtility.HtmlEncode(s ?? "");
        }

        // A text-only PDF: one line per heading and row, 60 lines a page, Helvetica 9 pt.
        private static void WritePdf(List<Block> blocks, string path)
        {
            var lines = new List<string>();
            foreach (Block b in blocks)
            {
                lines.Add(""); lines.Add(b.Heading);
                if (b.Image != null) { lines.Add("(image " + b.Image.Width + " x " + b.Image.Height + ")"); continue; }
                if (b.Columns != null) lines.Add(string.Join(" | ", b.Columns));
                lines.AddRange(b.Rows.Select(r => string.Join(" | ", r)));
            }
            var pages = new List<List<string>>();
            for (int i = 0; i < lines.Count; i += 60) pages.Add(lines.Skip(i).Take(60).ToList());
            if (pages.Count == 0) pages.Add(new List<string>());

            var objects = new List<string> { "<< /Type /Catalog /Pages 2 0 R >>", null, "<< /Type /Font /Subtype /Type1 /BaseFont /Helvetica >>" };
            var kids = new List<string>();
            foreach (List<string> page in pages)
            {
                var text = new StringBuilder("BT /F1 9 Tf 40 800 Td 12 TL\n");
                foreach (string line in page)
                    text.Append('(').Append(line.Replace("\\", "\\\\").Replace("(", "\\(").Replace(")", "\\)").Replace("\t", " ")).Append(") Tj T*\n");
                text.Append("ET");
                objects.Add("<< /Length " + Encoding.ASCII.GetByteCount(text.ToString()) + " >>\nstream\n" + text + "\nendstream");
                objects.Add("<< /Type /Page /Parent 2 0 R /MediaBox [0 0 595 842] /Resources << /Font << /F1 3 0 R >> >> /Contents " + (objects.Count) + " 0 R >>");
                kids.Add(objects.Count + " 0 R");
            }
            objects[1] = "<< /Type /Pages /Kids [" + string.Join(" ", kids) + "] /Count " + pages.Count + " >>";

            var pdf = new StringBuilder("%PDF-1.4\n");
            var offsets = new List<int>();
            for (int i = 0; i < objects.Count; i++)
            {
                offsets.Add(Encoding.ASCII.GetByteCount(pdf.ToString()));
                pdf.Append(i + 1).Append(" 0 obj\n").Append(objects[i]).Append("\nendobj\n");
            }
            int xref = Encoding.ASCII.GetByteCount(pdf.ToString());
            pdf.Append("xref\n0 ").Append(objects.Count + 1).Append("\n0000000000 65535 f \n");
            foreach (int o in offsets) pdf.Append(o.ToString("D10")).Append(" 00000 n \n");
            pdf.Append("trailer\n<< /Size ").Append(objects.Count + 1).Append(" /Root 1 0 R >>\nstartxref\n").Append(xref).Append("\n%%EOF\n");
            Directory.CreateDirectory(Path.GetDirectoryName(Path.GetFullPath(path)));
            File.WriteAllBytes(path, Encoding.ASCII.GetBytes(new string(pdf.ToString().Select(c => c < 128 ? c : '?').ToArray())));
        }

        // ---- dialogs ----

        private static string ChooseFile(string defaultPath)
        {
            using (var dialog = new SaveFileDialog { Title = "Print to file", FileName = defaultPath, Filter = "HTML report (*.html)|*.html" })
                return dialog.ShowDialog() == DialogResult.OK ? dialog.FileName : null;
        }

        private static string Choose(string title, string[] options, int selected)
        {
            using (var form = new Form { Text = title, Width = 260, Height = 150, FormBorderStyle = FormBorderStyle.FixedDialog, StartPosition = FormStartPosition.CenterParent })
            {
                var list = new ComboBox { Bounds = new Rectangle(10, 15, 220, 22), DropDownStyle = ComboBoxStyle.DropDownList };
                list.Items.AddRange(options);
                list.SelectedIndex = selected;
                var ok = new Button { Text = "OK", DialogResult = DialogResult.OK, Bounds = new Rectangle(70, 70, 75, 24) };
                var cancel = new Button { Text = "Cancel", DialogResult = DialogResult.Cancel, Bounds = new Rectangle(155, 70, 75, 24) };
                form.Controls.AddRange(new Control[] { list, ok, cancel });
                form.AcceptButton = ok;
                form.CancelButton = cancel;
                return form.ShowDialog() == DialogResult.OK ? (string)list.SelectedItem : null;
            }
        }
    }
}
