// Stand-in for the verification container (Interop.AgtDiagDCCont) and its file access (Interop.AgtDiagDCMgr):
// a test set with its instrument, hardware test chips and tests; each test with its limits, requirements and
// results; each result with named values, text results and signals. Kept as XML in a file:
//   <DiagnoseDC><TestSet><ComputerName/><Instrument>(SerialNumber, FriendlyName, ProductNumber, FirmwareVersion,
//   Clamshell/Identifier)</Instrument><HWTestChips><HWTestChip>(Type, LotNumber, Offset, Intensity)</HWTestChip>
//   </HWTestChips><Tests><Test key="ID">(ID, NiceName, Description, Qualification, AssayClass, Type, ExecutionEngine,
//   ApproximateTime, Apply, Limits/Limit(NiceName, Value, Unit), Requirements/Requirement(NiceName, Description),
//   Results/Result(Index, DateTime, Status, Comment, NamedValues/NamedValue(NiceName, Value, Unit), TextResults,
//   Signals/Signal(NiceName, Title, XLabel, YLabel, XStart, XStep, Color, Data), SignalCollections/SignalCollection
//   (Title, XLabel, YLabel, Signals)))</Test></Tests></TestSet><Versions><Version>(Number, DateTime, User,
//   ComputerName)</Version></Versions><Preview>(the preview XML as text)</Preview></DiagnoseDC>
// Enumerations are written by name (numbers are read too). Each Save records the machine's name in the test set and
// adds a Version; "binary" compression is gzip.
using System;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.IO;
using System.IO.Compression;
using System.Linq;
using System.Text;
using System.Xml;
using Interop.AgtDataAccess;
using Interop.msxml4;

namespace Interop.AgtDiagDCCont
{
    public enum QualificationType_Constants
    {
        QUALIFICATION_TYPE_UNDEFINED = 0,
        ctQualIQSW = 1,
        ctQualIQHW = 2,
        ctQualOQSW = 3,
        ctQualOQHW = 4,
    }

    public enum AssayClassType_Constants
    {
        atUndefined = 0,
        atDNA = 1,
        atRNA = 2,
        atProtein = 3,
        atOther = 4,
        atLabelChip = 5,
        atMdx = 6,
    }

    /// <summary>A test's state from its results (the values index the context's status images).</summary>
    public enum TestStatus_Constants
    {
        agtTestStatusNotRun = 0,
        agtTestStatusSkipped = 4,
        TEST_STATUS_EXECUTED_NOT_VERIFIED = 7,
        agtTestStatusWarning = 8,
        agtTestStatusPassed = 13,
        /// <summary>Not a status that results give: a value of its own, beside the image indices.</summary>
        TEST_STATUS_EXECUTED_VERIFIED = 14,
    }

    /// <summary>A result's state (the values index the context's execution status images).</summary>
    public enum ResultStatus_Constants
    {
        rsNotRun = 0,
        rsPassed = 1,
        rsFailed = 2,
        rsWarning = 3,
        rsSkipped = 4,
    }

    public enum ExecutionEngineType_Constants
    {
        ceCommand = 1,
        ceNamedValues = 2,
        ceDiffXMLs = 3,
        ceWinModule = 4,
    }

    /// <summary>IDs of tests that the diagnostic library treats specially.</summary>
    public enum DiagnoseLibID
    {
        AIO_LOOPBACK_TEST_ID = 1000,
    }

    /// <summary>A view of one element of the container's document.</summary>
    public abstract class DCElement
    {
        internal readonly XmlElement E;

        internal DCElement(XmlElement element)
        {
            E = element;
        }

        internal XmlElement Child(string name)
        {
            XmlElement c = E[name];
            if (c == null) c = (XmlElement)E.AppendChild(E.OwnerDocument.CreateElement(name));
            return c;
        }

        internal string Text(string name)
        {
            XmlElement c = E[name];
            return c == null ? "" : c.InnerText;
        }

        internal void SetText(string name, object value)
        {
            Child(name).InnerText = Convert.ToString(value, CultureInfo.InvariantCulture);
        }

        internal int Int(string name)
        {
            int v;
            return int.TryParse(Text(name), NumberStyles.Integer, CultureInfo.InvariantCulture, out v) ? v : 0;
        }

        internal float Float(string name)
        {
            float v;
            return float.TryParse(Text(name), NumberStyles.Float, CultureInfo.InvariantCulture, out v) ? v : 0f;
        }

        internal T Enum<T>(string name) where T : struct
        {
            T v;
            return System.Enum.TryParse(Text(name), true, out v) ? v : default(T);
        }
    }

    /// <summary>The elements named item under a list element, as views.</summary>
    public class DCList<T> : DCElement, IEnumerable where T : class
    {
        private readonly string item;
        private readonly Func<XmlElement, T> view;

        internal DCList(XmlElement element, string item, Func<XmlElement, T> view) : base(element)
        {
            this.item = item;
            this.view = view;
        }

        internal IEnumerable<XmlElement> Items { get { return E.ChildNodes.OfType<XmlElement>().Where(x => x.Name == item); } }

        public int Count { get { return Items.Count(); } }

        /// <summary>The item at a zero-based position.</summary>
        public T ItemAt(int index) { return view(Items.ElementAt(index)); }

        public T First { get { return Count == 0 ? null : ItemAt(0); } }

        public T Last { get { return Count == 0 ? null : ItemAt(Count - 1); } }

        public IEnumerator GetEnumerator() { return Items.Select(view).ToList().GetEnumerator(); }

        internal XmlElement New() { return (XmlElement)E.AppendChild(E.OwnerDocument.CreateElement(item)); }
    }

    public interface IAgtVespucciDiagDC
    {
        void Open(string fileName, bool readOnly = false);
        void Save(string fileName = "");
        DM_COMPRESSION_TECHNIQUES CompressionTechnique { get; set; }
        bool IsReadOnly { get; }
        string Preview { get; set; }
        IXMLDOMNode VersionInfo { get; }
        IAgtVespucciTestSet TestSet { get; }
        IAgtDataAccess AgtDataAccess { get; }
    }

    public interface IAgtVespucciTestSet
    {
        string ComputerName { get; set; }
        ITests Tests { get; }
        IInstrument Instrument { get; }
        IHWTestChips HWTestChips { get; }
    }

    public interface ITests : IEnumerable
    {
        int Count { get; }
        bool Exists(string key);
        ITest Item(string key);
    }

    public interface ITest
    {
        int ID { get; }
        string NiceName { get; }
        string Description { get; }
        QualificationType_Constants Qualification { get; }
        AssayClassType_Constants AssayClass { get; }
        int Type { get; }
        ExecutionEngineType_Constants ExecutionEngine { get; }
        int ApproximateTime { get; }
        bool Apply { get; set; }
        DCList<ILimit> Limits { get; }
        DCList<IRequirement> Requirements { get; }
        IResults Results { get; }
        int NumberOfExecutions { get; }
        /// <summary>Computed from the results; setting agtTestStatusNotRun clears the results.</summary>
        TestStatus_Constants Status { get; set; }
    }

    public interface ILimit { string NiceName { get; } string Value { get; } string Unit { get; } }

    public interface IRequirement { string NiceName { get; } string Description { get; } }

    public interface INamedValue { string NiceName { get; } string Value { get; } string Unit { get; } }

    public interface IResults : IEnumerable
    {
        int Count { get; }
        IResult ItemAt(int index);
        IResult Last { get; }
        /// <summary>Adds the next execution's result, dated now.</summary>
        IResult Add(ResultStatus_Constants status, string comment);
    }

    public interface IResult
    {
        int Index { get; }
        DateTime DateTime { get; }
        ResultStatus_Constants Status { get; }
        bool Passed { get; }
        string Comment { get; }
        INamedValues NamedValues { get; }
        ITextResults TextResults { get; }
        ISignals Signals { get; }
        DCList<ISignalCollection> SignalCollections { get; }
    }

    public interface INamedValues : IEnumerable
    {
        int Count { get; }
        INamedValue ItemAt(int index);
        void Add(string niceName, string value, string unit);
    }

    public interface ITextResults
    {
        bool HasData { get; }
        string Data { get; set; }
    }

    public interface ISignalCollection
    {
        string Title { get; }
        string XLabel { get; }
        string YLabel { get; }
        ISignals Signals { get; }
    }

    public interface ISignals : IEnumerable
    {
        int Count { get; }
        ISignal First { get; }
        ISignal Add(string niceName, string title, string xLabel, string yLabel, float xStart, float xStep, float[] data, int color);
    }

    public interface ISignal
    {
        string NiceName { get; }
        string Title { get; }
        string XLabel { get; }
        string YLabel { get; }
        float XStart { get; }
        float XStep { get; }
        float[] SignalData { get; }
        int SignalColor { get; }
    }

    public interface IInstrument
    {
        string SerialNumber { get; set; }
        string FriendlyName { get; set; }
        string ProductNumber { get; set; }
        string FirmwareVersion { get; set; }
        IClamshell Clamshell { get; }
    }

    public interface IClamshell { string Identifier { get; set; } }

    public interface IHWTestChips : IEnumerable
    {
        int Count { get; }
        /// <summary>Deletes the chip at a zero-based position, or every chip for -1.</summary>
        void DeleteAll(int index);
        IHWTestChip Add(int type, string lotNumber, string offset, string intensity);
    }

    public interface IHWTestChip : IDCSchemaElement
    {
        int Type { get; }
        string LotNumber { get; }
        string Offset { get; }
        string Intensity { get; }
    }

    /// <summary>The verification container: open, change and save a verification file.</summary>
    public class AgtVespucciDiagDC : IAgtVespucciDiagDC, IAgtDataAccess
    {
        private XmlDocument doc = NewDocument();
        private string file = "";
        private bool compressedOnLoad;

        public DM_COMPRESSION_TECHNIQUES CompressionTechnique { get; set; } = DM_COMPRESSION_TECHNIQUES.AGT_COMP_DONT_CHANGE;

        public bool IsReadOnly { get; private set; }

        private static XmlDocument NewDocument()
        {
            var d = new XmlDocument();
            d.LoadXml("<DiagnoseDC><TestSet/></DiagnoseDC>");
            return d;
        }

        private Root View { get { return new Root(doc.DocumentElement); } }

        public void Open(string fileName, bool readOnly = false)
        {
            byte[] bytes = File.ReadAllBytes(fileName);
            compressedOnLoad = bytes.Length > 2 && bytes[0] == 0x1f && bytes[1] == 0x8b;
            var d = new XmlDocument();
            d.LoadXml(DCFile.ReadXml(fileName));
            if (d.DocumentElement == null || d.DocumentElement["TestSet"] == null)
                throw new InvalidDataException(fileName + " is not a verification file.");
            doc = d;
            file = Path.GetFullPath(fileName);
            IsReadOnly = readOnly;
        }

        /// <summary>Saves to fileName, or to the opened file when it is empty; a read-only container cannot overwrite its file.</summary>
        public void Save(string fileName = "")
        {
            string target = string.IsNullOrEmpty(fileName) ? file : Path.GetFullPath(fileName);
            if (target.Length == 0) throw new InvalidOperationException("No file name to save the verification to.");
            if (IsReadOnly && target == file) throw new InvalidOperationException(file + " is open read-only.");

            XmlElement versions = doc.DocumentElement["Versions"] ?? (XmlElement)doc.DocumentElement.AppendChild(doc.CreateElement("Versions"));
            XmlElement version = (XmlElement)versions.AppendChild(doc.CreateElement("Version"));
            version.AppendChild(doc.CreateElement("Number")).InnerText = (versions.ChildNodes.Count - 1).ToString();
            version.AppendChild(doc.CreateElement("DateTime")).InnerText = System.DateTime.Now.ToString("s");
            version.AppendChild(doc.CreateElement("User")).InnerText = Environment.UserName;
            version.AppendChild(doc.CreateElement("ComputerName")).InnerText = Environment.MachineName;
            TestSet.ComputerName = Environment.MachineName;

            bool compress = CompressionTechnique == DM_COMPRESSION_TECHNIQUES.DM_COMPRESSION_BINARY
                || (CompressionTechnique == DM_COMPRESSION_TECHNIQUES.AGT_COMP_DONT_CHANGE && compressedOnLoad);
            Directory.CreateDirectory(Path.GetDirectoryName(target));
            using (Stream stream = File.Create(target))
            using (Stream output = compress ? new GZipStream(stream, CompressionMode.Compress) : stream)
                doc.Save(output);
            if (target != file) { file = target; IsReadOnly = false; }
        }

        /// <summary>The preview the context stores with the file (XML text), shown by the file dialog.</summary>
        public string Preview
        {
            get { XmlElement p = doc.DocumentElement["Preview"]; return p == null ? "" : p.InnerText; }
            set { View.SetText("Preview", value ?? ""); }
        }

        /// <summary>A copy of the version history (Versions/Version with Number, DateTime, User, ComputerName).</summary>
        public IXMLDOMNode VersionInfo
        {
            get
            {
                var copy = new XmlDocument();
                XmlElement versions = doc.DocumentElement["Versions"];
                copy.AppendChild(versions == null ? copy.CreateElement("Versions") : copy.ImportNode(versions, true));
                return XmlNodes.ToDom(copy.DocumentElement);
            }
        }

        public IAgtVespucciTestSet TestSet { get { return new TestSetView(View.Child("TestSet")); } }

        public IAgtDataAccess AgtDataAccess { get { return this; } }

        /// <summary>The text of the first node that the XPath access string selects in the file ("" when none).</summary>
        public object Get(string accessString)
        {
            XmlNode node = doc.DocumentElement.SelectSingleNode(accessString);
            return node == null ? "" : node.InnerText;
        }

        string IAgtDataAccess.Preview(string fileName)
        {
            return new Interop.AgtDiagDCMgr.AgtDataAccessDiagDC().Preview(fileName);
        }

        private class Root : DCElement { public Root(XmlElement e) : base(e) { } }
    }

    internal class TestSetView : DCElement, IAgtVespucciTestSet
    {
        public TestSetView(XmlElement e) : base(e) { }
        public string ComputerName { get { return Text("ComputerName"); } set { SetText("ComputerName", value); } }
        public ITests Tests { get { return new TestsView(Child("Tests")); } }
        public IInstrument Instrument { get { return new InstrumentView(Child("Instrument")); } }
        public IHWTestChips HWTestChips { get { return new HWTestChipsView(Child("HWTestChips")); } }
    }

    internal class TestsView : DCList<ITest>, ITests
    {
        public TestsView(XmlElement e) : base(e, "Test", x => new TestView(x)) { }

        private XmlElement Find(string key)
        {
            return Items.FirstOrDefault(t => (t.GetAttribute("key").Length > 0 ? t.GetAttribute("key") : (t["ID"] == null ? "" : t["ID"].InnerText)) == key.Trim());
        }

        public bool Exists(string key) { return Find(key) != null; }

        public ITest Item(string key)
        {
            XmlElement t = Find(key);
            if (t == null) throw new KeyNotFoundException("No test with key " + key);
            return new TestView(t);
        }
    }

    internal class TestView : DCElement, ITest
    {
        public TestView(XmlElement e) : base(e) { }
        public int ID { get { return Int("ID"); } }
        public string NiceName { get { return Text("NiceName"); } }
        public string Description { get { return Text("Description"); } }
        public QualificationType_Constants Qualification { get { return Enum<QualificationType_Constants>("Qualification"); } }
        public AssayClassType_Constants AssayClass { get { return Enum<AssayClassType_Constants>("AssayClass"); } }
        public int Type { get { return Int("Type"); } }
        public ExecutionEngineType_Constants ExecutionEngine { get { return Enum<ExecutionEngineType_Constants>("ExecutionEngine"); } }
        public int ApproximateTime { get { return Int("ApproximateTime"); } }
        public bool Apply { get { return Int("Apply") != 0 || Text("Apply").Equals("true", StringComparison.OrdinalIgnoreCase); } set { SetText("Apply", value ? 1 : 0); } }
        public DCList<ILimit> Limits { get { return new DCList<ILimit>(Child("Limits"), "Limit", x => new ValueView(x)); } }
        public DCList<IRequirement> Requirements { get { return new DCList<IRequirement>(Child("Requirements"), "Requirement", x => new ValueView(x)); } }
        public IResults Results { get { return new ResultsView(Child("Results")); } }
        public int NumberOfExecutions { get { return Results.Count; } }

        /// <summary>Not run without results; else from the results: all passed, last skipped, last failed, or passed after failures
        /// (warning). Setting agtTestStatusNotRun takes the test back to not run: its results are deleted.</summary>
        public TestStatus_Constants Status
        {
            set
            {
                if (value != TestStatus_Constants.agtTestStatusNotRun) throw new NotSupportedException("A test's status follows from its results.");
                XmlElement results = E["Results"];
                if (results != null) E.RemoveChild(results);
            }
            get
            {
                List<IResult> results = Results.Cast<IResult>().ToList();
                if (results.Count == 0) return TestStatus_Constants.agtTestStatusNotRun;
                ResultStatus_Constants last = results[results.Count - 1].Status;
                if (last == ResultStatus_Constants.rsSkipped) return TestStatus_Constants.agtTestStatusSkipped;
                if (last == ResultStatus_Constants.rsFailed || last == ResultStatus_Constants.rsNotRun) return TestStatus_Constants.TEST_STATUS_EXECUTED_NOT_VERIFIED;
                return results.All(r => r.Status == ResultStatus_Constants.rsPassed) ? TestStatus_Constants.agtTestStatusPassed : TestStatus_Constants.agtTestStatusWarning;
            }
        }
    }

    internal class ValueView : DCElement, ILimit, IRequirement, INamedValue
    {
        public ValueView(XmlElement e) : base(e) { }
        public string NiceName { get { return Text("NiceName"); } }
        public string Value { get { return Text("Value"); } }
        public string Unit { get { return Text("Unit"); } }
        public string Description { get { return Text("Description"); } }
    }

    internal class ResultsView : DCList<IResult>, IResults
    {
        public ResultsView(XmlElement e) : base(e, "Result", x => new ResultView(x)) { }

        public IResult Add(ResultStatus_Constants status, string comment)
        {
            var result = new ResultView(New());
            result.SetText("Index", Count - 1);
            result.SetText("DateTime", System.DateTime.Now.ToString("s"));
            result.SetText("Status", status.ToString());
            result.SetText("Comment", comment ?? "");
            return result;
        }
    }

    internal class ResultView : DCElement, IResult, ITextResults
    {
        public ResultView(XmlElement e) : base(e) { }
        public int Index { get { return Int("Index"); } }
        public DateTime DateTime { get { System.DateTime d; return System.DateTime.TryParse(Text("DateTime"), CultureInfo.InvariantCulture, DateTimeStyles.None, out d) ? d : System.DateTime.MinValue; } }
        public ResultStatus_Constants Status { get { return Enum<ResultStatus_Constants>("Status"); } }
        public bool Passed { get { return Status == ResultStatus_Constants.rsPassed; } }
        public string Comment { get { return Text("Comment"); } }
        public INamedValues NamedValues { get { return new NamedValuesView(Child("NamedValues")); } }
        public ITextResults TextResults { get { return this; } }
        public ISignals Signals { get { return new SignalsView(Child("Signals")); } }
        public DCList<ISignalCollection> SignalCollections { get { return new DCList<ISignalCollection>(Child("SignalCollections"), "SignalCollection", x => new SignalCollectionView(x)); } }
        bool ITextResults.HasData { get { return Text("TextResults").Length > 0; } }
        string ITextResults.Data { get { return Text("TextResults"); } set { SetText("TextResults", value ?? ""); } }
    }

    internal class NamedValuesView : DCList<INamedValue>, INamedValues
    {
        public NamedValuesView(XmlElement e) : base(e, "NamedValue", x => new ValueView(x)) { }

        public void Add(string niceName, string value, string unit)
        {
            var v = new ValueView(New());
            v.SetText("NiceName", niceName);
            v.SetText("Value", value);
            v.SetText("Unit", unit);
        }
    }

    internal class SignalCollectionView : DCElement, ISignalCollection
    {
        public SignalCollectionView(XmlElement e) : base(e) { }
        public string Title { get { return Text("Title"); } }
        public string XLabel { get { return Text("XLabel"); } }
        public string YLabel { get { return Text("YLabel"); } }
        public ISignals Signals { get { return new SignalsView(Child("Signals")); } }
    }

    internal class SignalsView : DCList<ISignal>, ISignals
    {
        public SignalsView(XmlElement e) : base(e, "Signal", x => new SignalView(x)) { }

        public ISignal Add(string niceName, string title, string xLabel, string yLabel, float xStart, float xStep, float[] data, int color)
        {
            var s = new SignalView(New());
            s.SetText("NiceName", niceName);
            s.SetText("Title", title);
            s.SetText("XLabel", xLabel);
            s.SetText("YLabel", yLabel);
            s.SetText("XStart", xStart.ToString("R", CultureInfo.InvariantCulture));
            s.SetText("XStep", xStep.ToString("R", CultureInfo.InvariantCulture));
            s.SetText("Color", color);
            s.SetText("Data", string.Join(" ", (data ?? new float[0]).Select(v => v.ToString("R", CultureInfo.InvariantCulture))));
            return s;
        }
    }

    internal class SignalView : DCElement, ISignal
    {
        public SignalView(XmlElement e) : base(e) { }
        public string NiceName { get { return Text("NiceName"); } }
        public string Title { get { return Text("Title"); } }
        public string XLabel { get { return Text("XLabel"); } }
        public string YLabel { get { return Text("YLabel"); } }
        public float XStart { get { return Float("XStart"); } }
        public float XStep { get { return Float("XStep"); } }
        public int SignalColor { get { return Int("Color"); } }

        public float[] SignalData
        {
            get
            {
                return Text("Data").Split(new[] { ' ', '\t', '\r', '\n' }, StringSplitOptions.RemoveEmptyEntries)
                    .Select(v => float.Parse(v, NumberStyles.Float, CultureInfo.InvariantCulture)).ToArray();
            }
        }
    }

    internal class InstrumentView : DCElement, IInstrument, IClamshell
    {
        public InstrumentView(XmlElement e) : base(e) { }
        public string SerialNumber { get { return Text("SerialNumber"); } set { SetText("SerialNumber", value); } }
        public string FriendlyName { get { return Text("FriendlyName"); } set { SetText("FriendlyName", value); } }
        public string ProductNumber { get { return Text("ProductNumber"); } set { SetText("ProductNumber", value); } }
        public string FirmwareVersion { get { return Text("FirmwareVersion"); } set { SetText("FirmwareVersion", value); } }
        public IClamshell Clamshell { get { return this; } }
        string IClamshell.Identifier { get { return Child("Clamshell")["Identifier"] == null ? "" : Child("Clamshell")["Identifier"].InnerText; } set { new InstrumentView(Child("Clamshell")).SetText("Identifier", value); } }
    }

    internal class HWTestChipsView : DCList<IHWTestChip>, IHWTestChips
    {
        public HWTestChipsView(XmlElement e) : base(e, "HWTestChip", x => new HWTestChipView(x)) { }

        public void DeleteAll(int index)
        {
            List<XmlElement> chips = Items.ToList();
            foreach (XmlElement chip in index < 0 ? chips : chips.Skip(index).Take(1)) E.RemoveChild(chip);
        }

        public IHWTestChip Add(int type, string lotNumber, string offset, string intensity)
        {
            var chip = new HWTestChipView(New());
            chip.SetText("Type", type);
            chip.SetText("LotNumber", lotNumber);
            chip.SetText("Offset", offset);
            chip.SetText("Intensity", intensity);
            return chip;
        }
    }

    internal class HWTestChipView : DCElement, IHWTestChip, IDCPropertyInfo
    {
        private static readonly string[] TypeNames = { "Unknown", "Autofocus chip", "Electrode cleaning chip", "Leak current chip", "Pressure test chip" };

        public HWTestChipView(XmlElement e) : base(e) { }
        public int Type { get { return Int("Type"); } }
        public string LotNumber { get { return Text("LotNumber"); } }
        public string Offset { get { return Text("Offset"); } }
        public string Intensity { get { return Text("Intensity"); } }

        /// <summary>Only Type has an enumeration: the chip type names by number.</summary>
        public IDCPropertyInfo DCPropertyInfo(string name)
        {
            if (name != "Type") throw new ArgumentException("No enumeration for " + name);
            return this;
        }

        IDictionary IDCPropertyInfo.Enumerations
        {
            get
            {
                var table = new Hashtable();
                for (int i = 0; i < TypeNames.Length; i++) { table[(long)i] = TypeNames[i]; table[i] = TypeNames[i]; }
                return table;
            }
        }
    }
}

namespace Interop.AgtDiagDCMgr
{
    /// <summary>Previews a verification file: the preview XML stored in it ("" when it has none or is no verification file).</summary>
    public class AgtDataAccessDiagDC : IAgtDataAccess
    {
        public string Preview(string fileName)
        {
            try
            {
                var dc = new Interop.AgtDiagDCCont.AgtVespucciDiagDC();
                dc.Open(fileName, true);
                return dc.Preview;
            }
            catch (Exception)
            {
                return "";
            }
        }

        public object Get(string accessString)
        {
            throw new NotSupportedException("A file preview has no open container to read " + accessString + " from.");
        }
    }
}
