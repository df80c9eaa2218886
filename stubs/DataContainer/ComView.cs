// Stand-in for the data container's COM type library (Interop.AgtDataContainer): the interfaces and
// enumerations that the contexts and the servers use. The objects behind them are those of the .NET view
// (Model.cs, VespucciDC.cs); interface members return those objects, which implement the interfaces, and
// the COM-only members (assay header, method, log book, the setpoint tables of the reports) are added to
// the same classes here.
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using Agilent.Bioanalyzer.DataContainer;
using Interop.AgtDataAccess;
using Interop.msxml4;

namespace Interop.AgtDataContainer
{
    /// <summary>Chip set types, 0 none; Chipset.Type indexes the schema's AssayTypeNames in this order.</summary>
    public enum TypeConstants
    {
        TYPE_MO = 1,
        TYPE_CA = 2,
        CHIPSET = 3,
        CHIPSET_TYPE_PLATE = 4,
        TYPE_DIRECT = 5,
        TYPE_PICO = 6,
        TYPE_RNA = 7,
        ASSAY_RUN = 8,
        VALIDATION = 9,
    }

    /// <summary>File types, 0 none.</summary>
    public enum FileTypeConstants
    {
        FILE_TYPE_ASSAY = 1,
        FILE_TYPE_DATA = 2,
        FILE_TYPE_CELLULAR = 3,
        FILE_TYPE_COMPARISON = 4,
        FILE_TYPE_MINIGEL = 5,
        FILE_TYPE_UNKNOWN = 6,
    }

    /// <summary>Assay classes, 0 none; AssayHeader.Class indexes the schema's AssayClassNames in this order.</summary>
    public enum ClassConstants
    {
        CLASS_DNA = 1,
        CLASS_RNA,
        CLASS_PROTEIN,
        CLASS_CELL,
        CLASS_GX,
        CLASS_CV,
        CLASS_EM,
        CLASS_ONECHIP,
        CLASS_DATAPROFILING,
        CLASS_ADULTERATION_ASSAY,
        CLASS_DIVERSILAB_ASSAY,
        CLASS_GLYCAN_ASSAY,
        clsAssay2500AutoExpert,
    }

    /// <summary>Assay sub-classes; AssayHeader.SubClass indexes the schema's SubClass enumeration in this order.</summary>
    public enum SubClassConstants
    {
        SUBCLASS_DEFAULT = 0,
        SUBCLASS_RNA_NANO,
        SUBCLASS_QT,
        SUBCLASS_DNA_HS,
        SUBCLASS_DNA_LMW,
        SUBCLASS_DNA_PCR_PRODUCT,
        SUBCLASS_DNA_PRODUCTION_HR,
        SUBCLASS_DNA_PRODUCTION_LR_DEFAULT,
        SUBCLASS_LIPID_NSC,
        SUBCLASS_ADULTERATION_NSC,
        SUBCLASS_CELL_RNA_Plant_Default,
        SUBCLASS_CELL_RNA_Pico_Default,
        SUBCLASS_CELL_RNA_Nano_Default,
        SUBCLASS_CELL_RNA_Generic_Default,
        SUBCLASS_CELL_RNA_Pico_PRO_Protein_Default,
        SUBCLASS_CELL_RNA_Plant_PRO_Protein_Default,
        SUBCLASS_CELL_RNA_Generic_PRO_Protein_Default,
        SUBCLASS_CELL_RNA_Nano_PRO_Protein_Default,
        SUBCLASS_CELL_SMALL_MOLECULE_Default,
    }

    public enum SampleTypeShortLabel_Constants
    {
        enumSampleTypeShortLabel_Constants_Sample = 0,
        enumSampleTypeShortLabel_Constants_Ladder = 1,
    }

    public enum Sample_ReviewConstants
    {
        enumSample_ReviewConstants_NotReviewed = 0,
        enumSample_ReviewConstants_Reviewed = 1,
    }

    public enum DC_TRANSACTION_TYPE
    {
        DC_TRANS_PROPS_BIT = 3,
    }

    public enum LogBookEntryType
    {
        agtLogbookEntryTypeTool = 0,
    }

    public interface IAgtVespucciDC
    {
        Chipset Chipset { get; }
        void Open(string fileName, bool readOnly = false, int version = -1);
        void Close();
        void Save(string fileName = "");
        bool IsFileModified { get; }
        string DefaultSavePath { get; set; }
        DM_COMPRESSION_TECHNIQUES CompressionTechnique { get; set; }
        void BeginTransaction(int transactionId, bool isAuditTrail = true);
        void CommitTransaction(int transactionId, object signature = null);
        void RollbackTransaction(int transactionId, object signature = null);
        bool TransactionStarted(int transactionId);
        int GetNumOfChangesInTransaction(int transactionId);
        void PurgeTransactions();
        void BeginCommentBlock(int transactionId, string comment);
        void EndCommentBlock(int transactionId);
        void CreateVersion(string comment = "");
        void DeleteVersion(int version);
        int Version { get; }
        int LastVersion { get; }
        IXMLDOMNode VersionInfo { get; }
        IAgtDataAccess AgtDataAccess { get; }
        ISchema Schema();
    }

    public interface IChipset
    {
        ChipCollection Chips { get; }
        TypeConstants Type { get; set; }
        FileTypeConstants FileType { get; set; }
        Method Method { get; }
        LogBook LogBook { get; }
        IExternalLinks ExternalLinks { get; }
        void SaveAs(string fileName);
    }

    public interface IChip
    {
        AssayHeader AssayHeader { get; }
        AssayBody AssayBody { get; }
        FileCollection Files { get; }
        ComPortSettings ComPortSettings { get; }
        string PacketFileName { get; set; }
        int WellIDAcquiring { get; set; }
    }

    public interface IAssayHeader_RequiredInstrumentOptions
    {
        bool HighTemperatureHeaterPlate { get; set; }
    }

    public interface ISamples : IEnumerable
    {
        int Count { get; }
        int[] Keys();
    }

    public interface ISample
    {
        int Index { get; }
        string Name { get; }
        SampleTypeShortLabel_Constants SampleTypeShortLabel { get; }
        bool HasData { get; }
        DataStatus DataStatus { get; }
        Sample_ReviewConstants Review { get; set; }
        DASampleSetpoints DASampleSetpoints { get; }
    }

    public interface IMethod
    {
        string CurrentWorkflowLevelID { get; set; }
        Workflow Workflow { get; }
        DCCollection<Instrument> Instruments { get; }
    }

    public interface IWorkflowLevel
    {
        string ID { get; }
        string Name { get; }
    }

    public interface IInstrument
    {
        string SerialNumber { get; }
    }

    /// <summary>A setpoint table of the reports: its channel entries.</summary>
    public interface IDAMChannels<T>
    {
        int Count { get; }
        T First();
        T Item(object key);
    }

    public interface IDAMChannel
    {
        bool Apply(object channel = null);
    }

    public interface IDAMIntegrator_Channel : IDAMChannel { }
    public interface IDAMIntegrator2_Channel : IDAMChannel { }
    public interface IDAMSavitzkyGolay_Channel : IDAMChannel { }
    public interface IDAMFragment_Channel : IDAMChannel { }
    public interface IDAMHDLRegionDetection_Channel : IDAMChannel { }
    public interface IDAMSmearAnalysis_Channel : IDAMChannel { }
    public interface IDAMIntegrator : IDAMChannels<IDAMIntegrator_Channel> { }
    public interface IDAMIntegrator2 : IDAMChannels<IDAMIntegrator2_Channel> { }
    public interface IDAMSavitzkyGolay : IDAMChannels<IDAMSavitzkyGolay_Channel> { }
    public interface IDAMFragment : IDAMChannels<IDAMFragment_Channel> { }
    public interface IDAMHDLRegionDetection : IDAMChannels<IDAMHDLRegionDetection_Channel> { }
    public interface IDAMSmearAnalysis : IDAMChannels<IDAMSmearAnalysis_Channel> { }
}

namespace Agilent.Bioanalyzer.DataContainer
{
    using Interop.AgtDataContainer;

    public partial class VespucciDC
    {
        /// <summary>Called after each logged attribute change.</summary>
        protected virtual void Changed(System.Xml.XmlElement element, string name, string old) { }
    }

    public partial class Chipset : IChipset
    {
        public TypeConstants Type { get { return G<TypeConstants>(); } set { P(value); } }
        public FileTypeConstants FileType { get { return G<FileTypeConstants>(); } set { P(value); } }
        public Method Method { get { return Child<Method>("Method"); } }
        public LogBook LogBook { get { return Child<LogBook>("LogBook"); } }

        public IExternalLinks ExternalLinks
        {
            get { return new ExternalLinks(Doc.ChildElement(E, "ExternalLinks", null), Doc.SetAttribute, Doc.Insert); }
        }

        /// <summary>The file of the chip set's data container.</summary>
        public string FileName
        {
            get { return Doc.FileName; }
        }

        /// <summary>Writes the whole data container of this chip set to the file, which becomes its file.</summary>
        public void SaveAs(string fileName)
        {
            Doc.Save(fileName);
        }
    }

    public partial class Chip : IChip
    {
        public AssayHeader AssayHeader { get { return Child<AssayHeader>("AssayHeader"); } }
        public ComPortSettings ComPortSettings { get { return Child<ComPortSettings>("ComPortSettings"); } }
        public string PacketFileName { get { return G<string>(); } set { P(value); } }
        /// <summary>The sample being acquired, -1 when none.</summary>
        public int WellIDAcquiring { get { return E.HasAttribute("WellIDAcquiring") ? G<int>() : -1; } set { P(value); } }
    }

    public class AssayHeader : DCNode
    {
        public ClassConstants Class { get { return G<ClassConstants>(); } set { P(value); } }
        public SubClassConstants SubClass { get { return G<SubClassConstants>(); } set { P(value); } }
        public TypeConstants Type { get { return G<TypeConstants>(); } set { P(value); } }
        public string Title { get { return G<string>(); } set { P(value); } }
        public string FileName { get { return G<string>(); } set { P(value); } }
        public string Owner { get { return G<string>(); } set { P(value); } }
        public bool DemoMode { get { return G<bool>(); } set { P(value); } }
        /// <summary>The data file whose signals a simulated run replays.</summary>
        public string SimulationFile { get { return G<string>(); } set { P(value); } }
        public RequiredInstrumentOptions RequiredInstrumentOptions { get { return Child<RequiredInstrumentOptions>("RequiredInstrumentOptions"); } }
    }

    public class RequiredInstrumentOptions : DCNode, IAssayHeader_RequiredInstrumentOptions
    {
        public bool HighTemperatureHeaterPlate { get { return G<bool>(); } set { P(value); } }
    }

    public enum ComPort_BaudRate_Constants
    {
        Agt9600 = 9600,
    }

    public class ComPortSettings : DCNode
    {
        public short ComPort { get { return G<short>(); } set { P(value); } }
        public ComPort_BaudRate_Constants BaudRate { get { return G<ComPort_BaudRate_Constants>(); } set { P(value); } }
        public short DataBits { get { return G<short>(); } set { P(value); } }
        public bool Cts { get { return G<bool>(); } set { P(value); } }
        public bool Dsr { get { return G<bool>(); } set { P(value); } }
        public short DAQ_SerialFlowControl { get { return G<short>(); } set { P(value); } }
        public short DAQ_SerialParity { get { return G<short>(); } set { P(value); } }
        public short DAQ_SerialStopBits { get { return G<short>(); } set { P(value); } }
    }

    public partial class DAAssaySetpoints
    {
        public DAMAssayInfoCommon DAMAssayInfoCommon { get { return Child<DAMAssayInfoCommon>("DAMAssayInfoCommon"); } }
    }

    public class DAMAssayInfoCommon : DCNode
    {
        public int NumOfChannels { get { return G<int>(); } set { P(value); } }
        public int CustomMeasureNumOfChannels { get { return G<int>(); } set { P(value); } }
    }

    public partial class DataFile
    {
        public bool HasData
        {
            get { return Samples.Any(s => s.HasData); }
        }
    }

    public partial class SampleCollection : ISamples
    {
        /// <summary>The samples' indexes.</summary>
        public int[] Keys()
        {
            return this.Select(s => s.Index).ToArray();
        }
    }

    public partial class Sample : ISample
    {
        public SampleTypeShortLabel_Constants SampleTypeShortLabel
        {
            get
            {
                return Category == DCEnum.SampleCategoryConstant.SampleCategory_Ladder
                    ? SampleTypeShortLabel_Constants.enumSampleTypeShortLabel_Constants_Ladder
                    : SampleTypeShortLabel_Constants.enumSampleTypeShortLabel_Constants_Sample;
            }
        }

        public Sample_ReviewConstants Review { get { return G<Sample_ReviewConstants>(); } set { P(value); } }

        /// <summary>True when a detector channel holds a signal.</summary>
        public bool HasData
        {
            get { return DASignals.DetectorChannels.Any(c => c.SignalData.RawSignal.Length > 0); }
        }
    }

    public class Method : DCNode, IMethod
    {
        public string CurrentWorkflowLevelID { get { return G<string>(); } set { P(value); } }
        public Workflow Workflow { get { return Child<Workflow>("Workflow"); } }
        public DCCollection<Instrument> Instruments { get { return Child<DCCollection<Instrument>>("Instruments"); } }
    }

    public class Workflow : DCNode
    {
        public DCCollection<WorkflowLevel> WorkflowLevels { get { return Child<DCCollection<WorkflowLevel>>("WorkflowLevels"); } }
    }

    public class WorkflowLevel : DCNode, IWorkflowLevel
    {
        public string ID { get { return G<string>(); } set { P(value); } }
        public string Name { get { return G<string>(); } set { P(value); } }
    }

    public class Instrument : DCNode, IInstrument
    {
        public string SerialNumber { get { return G<string>(); } set { P(value); } }
    }

    /// <summary>The chip set's run log book; log entries are written into its element.</summary>
    public class LogBook : DCNode, IDCStorage
    {
        public object XMLDOMNode
        {
            get { return Interop.msxml4.XMLDOMNode.FromXmlNode(E); }
        }
    }

    public partial class DASampleSetpoints
    {
        public DAMChannelCollection DAMIntegrator2 { get { return Child<DAMChannelCollection>("DAMIntegrator2"); } }
        public DAMChannelCollection DAMSavitzkyGolay { get { return Child<DAMChannelCollection>("DAMSavitzkyGolay"); } }
        public DAMChannelCollection DAMFragment { get { return Child<DAMChannelCollection>("DAMFragment"); } }
        public DAMChannelCollection DAMHDLRegionDetection { get { return Child<DAMChannelCollection>("DAMHDLRegionDetection"); } }
        public DAMChannelCollection DAMSmearAnalysis { get { return Child<DAMChannelCollection>("DAMSmearAnalysis"); } }
    }

    /// <summary>A setpoint table that the analysis steps here do not read: whether its channel applies.</summary>
    public class DAMChannel : DCNode, IDAMIntegrator2_Channel, IDAMSavitzkyGolay_Channel, IDAMFragment_Channel,
        IDAMHDLRegionDetection_Channel, IDAMSmearAnalysis_Channel
    {
        public bool Apply(object channel = null) { return G<bool>(); }
    }

    public class DAMChannelCollection : ChannelCollection<DAMChannel>, IDAMIntegrator2, IDAMSavitzkyGolay, IDAMFragment,
        IDAMHDLRegionDetection, IDAMSmearAnalysis
    {
        private DAMChannel ByKey(object key) { return Find(System.Convert.ToString(key, System.Globalization.CultureInfo.InvariantCulture)); }
        IDAMIntegrator2_Channel IDAMChannels<IDAMIntegrator2_Channel>.First() { return First(); }
        IDAMIntegrator2_Channel IDAMChannels<IDAMIntegrator2_Channel>.Item(object key) { return ByKey(key); }
        IDAMSavitzkyGolay_Channel IDAMChannels<IDAMSavitzkyGolay_Channel>.First() { return First(); }
        IDAMSavitzkyGolay_Channel IDAMChannels<IDAMSavitzkyGolay_Channel>.Item(object key) { return ByKey(key); }
        IDAMFragment_Channel IDAMChannels<IDAMFragment_Channel>.First() { return First(); }
        IDAMFragment_Channel IDAMChannels<IDAMFragment_Channel>.Item(object key) { return ByKey(key); }
        IDAMHDLRegionDetection_Channel IDAMChannels<IDAMHDLRegionDetection_Channel>.First() { return First(); }
        IDAMHDLRegionDetection_Channel IDAMChannels<IDAMHDLRegionDetection_Channel>.Item(object key) { return ByKey(key); }
        IDAMSmearAnalysis_Channel IDAMChannels<IDAMSmearAnalysis_Channel>.First() { return First(); }
        IDAMSmearAnalysis_Channel IDAMChannels<IDAMSmearAnalysis_Channel>.Item(object key) { return ByKey(key); }
    }

    public partial class DAMIntegratorCollection : IDAMIntegrator
    {
        IDAMIntegrator_Channel IDAMChannels<IDAMIntegrator_Channel>.First() { return First(); }
        IDAMIntegrator_Channel IDAMChannels<IDAMIntegrator_Channel>.Item(object key) { return Find(System.Convert.ToString(key, System.Globalization.CultureInfo.InvariantCulture)); }
    }

    public partial class DAMIntegrator : IDAMIntegrator_Channel
    {
        bool IDAMChannel.Apply(object channel) { return Apply; }
    }

    public partial class AssayBody
    {
        /// <summary>The assay's analysis steps in order.</summary>
        internal DCCollection<AnalysisStep> AnalysisSteps { get { return Child<DCCollection<AnalysisStep>>("AnalysisSteps"); } }
    }

    /// <summary>An analysis step of the assay: the ProgId of its class and the channel it runs on.</summary>
    public class AnalysisStep : DCNode
    {
        public string ProgId { get { return G<string>(); } set { P(value); } }
        public DCEnum.ChannelIdConstant Channel { get { return G<DCEnum.ChannelIdConstant>(); } set { P(value); } }
    }
}
