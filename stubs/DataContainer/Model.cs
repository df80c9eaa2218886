// Stand-in for the data container's object model (.NET view, namespace Agilent.Bioanalyzer.DataContainer):
// chip set, chips, files, samples, signals, the analysis setpoints (DAM*) and results (DAR*), peaks,
// fragments and errors. The same objects implement the COM view (Interop.AgtDataContainer, ComView.cs).
// Every value lives in the container's XML (Node.cs); only the members that the project's code calls.
using System;
using System.Globalization;
using System.Linq;
using System.Xml;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.DataContainer
{
    public partial class Chipset : DCNode
    {
        /// <summary>The chip set behind an object that the host hands in: a chip set or its data container.</summary>
        public static Chipset Create(object chipset)
        {
            var dc = chipset as VespucciDC;
            return dc != null ? dc.Chipset : (Chipset)chipset;
        }

        public ChipCollection Chips { get { return Child<ChipCollection>("Chips"); } }
    }

    public class ChipCollection : DCCollection<Chip> { }

    public partial class Chip : DCNode
    {
        public FileCollection Files { get { return Child<FileCollection>("Files"); } }
        public AssayBody AssayBody { get { return Child<AssayBody>("AssayBody"); } }
        public DataStatus DataStatus { get { return Child<DataStatus>("DataStatus"); } }
    }

    public class FileCollection : DCCollection<DataFile> { }

    public partial class DataFile : DCNode
    {
        public FileResults FileResults { get { return Child<FileResults>("FileResults"); } }
        public SampleCollection Samples { get { return Child<SampleCollection>("Samples"); } }
    }

    public class FileResults : DCNode
    {
        public int SampleKey { get { return G<int>(); } set { P(value); } }
        public ChannelIdConstant ActiveSetpointChannel { get { return G<ChannelIdConstant>(); } set { P(value); } }
        public ChannelIdConstant ActiveResultChannel { get { return G<ChannelIdConstant>(); } set { P(value); } }
    }

    public partial class AssayBody : DCNode
    {
        public DAAssaySetpoints DAAssaySetpoints { get { return Child<DAAssaySetpoints>("DAAssaySetpoints"); } }
        /// <summary>The assay's sample setpoints: each sample starts with a copy of them.</summary>
        public DASampleSetpoints DASampleSetpoints { get { return Child<DASampleSetpoints>("DASampleSetpoints"); } }
    }

    public partial class DAAssaySetpoints : DCNode
    {
        public DAMAssayInfoMolecular DAMAssayInfoMolecular { get { return Child<DAMAssayInfoMolecular>("DAMAssayInfoMolecular"); } }
    }

    public class DAMAssayInfoMolecular : DCNode
    {
        public bool AnalysisOn { get { return G<bool>(); } set { P(value); } }
        public bool UseTimeCorrectedAreas { get { return G<bool>(); } set { P(value); } }
        public int LadderKey { get { return G<int>(); } set { P(value); } }
        public bool GlobalAlignment { get { return G<bool>(); } set { P(value); } }
        public bool PiecewiseAlignment { get { return G<bool>(); } set { P(value); } }
        public float VirtualLowerMarkerTime { get { return G<float>(); } set { P(value); } }
        public float VirtualUpperMarkerTime { get { return G<float>(); } set { P(value); } }
        public float LadderConcentration { get { return G<float>(); } set { P(value); } }
        public float SeparationLength { get { return G<float>(); } set { P(value); } }

        /// <summary>The ladder's fragments in migration order.</summary>
        public LadderPeakDefinition[] LadderPeaks
        {
            get { return Child<DCCollection<LadderPeakDefinition>>("LadderPeaks").ToArray(); }
        }
    }

    public class LadderPeakDefinition : DCNode
    {
        public float Size { get { return G<float>(); } set { P(value); } }
    }

    public class DataStatus : DCNode
    {
        public DescriptionConstant Description { get { return G<DescriptionConstant>(); } set { P(value); } }
        public bool FinishedDataAcq { get { return G<bool>(); } set { P(value); } }
    }

    public partial class SampleCollection : DCCollection<Sample>
    {
        /// <summary>The sample with the given Index, or null.</summary>
        public Sample Item(int index)
        {
            return this.FirstOrDefault(s => s.Index == index);
        }
    }

    public partial class Sample : DCNode
    {
        public int Index { get { return G<int>(); } set { P(value); } }
        public string Name { get { return G<string>(); } set { P(value); } }
        public SampleCategoryConstant Category { get { return G<SampleCategoryConstant>(); } set { P(value); } }
        public LadderOriginConstant LadderOrigin { get { return G<LadderOriginConstant>(); } set { P(value); } }
        public ChannelIdConstant LadderChannel { get { return G<ChannelIdConstant>(); } set { P(value); } }
        public int ResultFlagColor { get { return G<int>(); } set { P(value); } }
        public string ResultFlagCommonLabel { get { return G<string>(); } set { P(value); } }
        public DataStatus DataStatus { get { return Child<DataStatus>("DataStatus"); } }
        public DASignals DASignals { get { return Child<DASignals>("DASignals"); } }
        public DAResultStructures DAResultStructures { get { return Child<DAResultStructures>("DAResultStructures"); } }
        public ErrorCollection Errors { get { return Child<ErrorCollection>("Errors"); } }

        /// <summary>The sample's own setpoints, first copied from the assay's.</summary>
        public DASampleSetpoints DASampleSetpoints
        {
            get
            {
                return Child<DASampleSetpoints>("DASampleSetpoints", () =>
                {
                    var chip = Parent<Chip>();
                    return chip == null ? null : chip.AssayBody.DASampleSetpoints.E;
                });
            }
        }
    }

    public class DASignals : DCNode
    {
        public DetectorChannelCollection DetectorChannels { get { return Child<DetectorChannelCollection>("DetectorChannels"); } }
        public SignalCurrentCollection Currents { get { return Child<SignalCurrentCollection>("Currents"); } }
        public SignalVoltageCollection Voltages { get { return Child<SignalVoltageCollection>("Voltages"); } }
    }

    public class DetectorChannelCollection : ChannelCollection<DetectorChannel> { }
    public class SignalCurrentCollection : ChannelCollection<DetectorChannel> { }
    public class SignalVoltageCollection : ChannelCollection<DetectorChannel> { }

    public class DetectorChannel : DCNode
    {
        public SignalData SignalData { get { return Child<SignalData>("SignalData"); } }
    }

    public class SignalData : DCNode
    {
        public float[] RawSignal { get { return G<float[]>() ?? new float[0]; } set { P(value); } }
        public float[] ProcessedSignal { get { return G<float[]>() ?? new float[0]; } set { P(value); } }
        public int NumberOfSamples { get { return G<int>(); } set { P(value); } }
        public float XStart { get { return G<float>(); } set { P(value); } }
        public float XStartAligned { get { return G<float>(); } set { P(value); } }
        public float XStep { get { return G<float>(); } set { P(value); } }
        public float XStepAligned { get { return G<float>(); } set { P(value); } }
        public float AlignmentBias { get { return G<float>(); } set { P(value); } }
        public float AlignmentScale { get { return G<float>(); } set { P(value); } }
        public float MinValue { get { return G<float>(); } set { P(value); } }
        public float MaxValue { get { return G<float>(); } set { P(value); } }
        public float XMinVisibleRange { get { return G<float>(); } set { P(value); } }
        public float XMaxVisibleRange { get { return G<float>(); } set { P(value); } }
        public float YMinVisibleRange { get { return G<float>(); } set { P(value); } }
        public float YMaxVisibleRange { get { return G<float>(); } set { P(value); } }
        public string Name { get { return G<string>(); } set { P(value); } }
        public ChannelIdConstant ChannelId { get { return G<ChannelIdConstant>(); } set { P(value); } }
        public UnitX UnitX { get { return G<UnitX>(); } set { P(value); } }
        public UnitY UnitY { get { return G<UnitY>(); } set { P(value); } }
    }

    public class ErrorCollection : DCCollection<ErrorItem>
    {
        public ErrorItem Add(int code, string description, SeverityConstant severity, bool persistent,
                             ChannelIdConstant setpointChannel, ChannelIdConstant resultChannel)
        {
            ErrorItem item = AddKey((Count + 1).ToString(CultureInfo.InvariantCulture));
            item.Code = code;
            item.Description = description;
            item.Severity = severity;
            item.Persistent = persistent;
            item.SetpointChannel = setpointChannel;
            item.ResultChannel = resultChannel;
            return item;
        }
    }

    public class ErrorItem : DCNode
    {
        public int Code { get { return G<int>(); } set { P(value); } }
        public string Description { get { return G<string>(); } set { P(value); } }
        public SeverityConstant Severity { get { return G<SeverityConstant>(); } set { P(value); } }
        public bool Persistent { get { return G<bool>(); } set { P(value); } }
        public ChannelIdConstant SetpointChannel { get { return G<ChannelIdConstant>(); } set { P(value); } }
        public ChannelIdConstant ResultChannel { get { return G<ChannelIdConstant>(); } set { P(value); } }
    }

    // ---- setpoints ----

    public partial class DASampleSetpoints : DCNode
    {
        public ChannelCollection<DAMCommon> DAMCommon { get { return Child<ChannelCollection<DAMCommon>>("DAMCommon"); } }
        public ChannelCollection<DAMAlignment> DAMAlignment { get { return Child<ChannelCollection<DAMAlignment>>("DAMAlignment"); } }
        public DAMFragment2Collection DAMFragment2 { get { return Child<DAMFragment2Collection>("DAMFragment2"); } }
        public ChannelCollection<DAMRIN> DAMRIN { get { return Child<ChannelCollection<DAMRIN>>("DAMRIN"); } }
        public ChannelCollection<DAMSizing> DAMSizing { get { return Child<ChannelCollection<DAMSizing>>("DAMSizing"); } }
        public ChannelCollection<DAMStandardCurve> DAMStandardCurve { get { return Child<ChannelCollection<DAMStandardCurve>>("DAMStandardCurve"); } }
        public ChannelCollection<DAMNoiseCalculation> DAMNoiseCalculation { get { return Child<ChannelCollection<DAMNoiseCalculation>>("DAMNoiseCalculation"); } }
        public ChannelCollection<DAMNoiseFlagging> DAMNoiseFlagging { get { return Child<ChannelCollection<DAMNoiseFlagging>>("DAMNoiseFlagging"); } }
        public ChannelCollection<DAMConcentration> DAMConcentration { get { return Child<ChannelCollection<DAMConcentration>>("DAMConcentration"); } }
        public ChannelCollection<DAMPeakPercentOfTotal> DAMPeakPercentOfTotal { get { return Child<ChannelCollection<DAMPeakPercentOfTotal>>("DAMPeakPercentOfTotal"); } }
        public ChannelCollection<DAMBaseline> DAMBaseline { get { return Child<ChannelCollection<DAMBaseline>>("DAMBaseline"); } }
        public DAMIntegratorCollection DAMIntegrator { get { return Child<DAMIntegratorCollection>("DAMIntegrator"); } }
    }

    public class DAMFragment2Collection : ChannelCollection<DAMFragment2> { }

    public class DAMCommon : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float MinAnalysisRange { get { return G<float>(); } set { P(value); } }
        public float MaxAnalysisRange { get { return G<float>(); } set { P(value); } }
        public bool UseAlignedTime { get { return G<bool>(); } set { P(value); } }
    }

    public class DAMAlignment : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float MaxAbsoluteSectionScaleDeviation { get { return G<float>(); } set { P(value); } }
        public float MaxRelativeSectionScaleDeviation { get { return G<float>(); } set { P(value); } }
    }

    public class DAMFragment2 : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float FragmentsMinDistance { get { return G<float>(); } set { P(value); } }
        public float FragmentMinWidth { get { return G<float>(); } set { P(value); } }
        public bool UseDynamicTimeWindows { get { return G<bool>(); } set { P(value); } }
        public bool UsePeakTimeCorrection { get { return G<bool>(); } set { P(value); } }
        public bool Use12TonePeakBounds { get { return G<bool>(); } set { P(value); } }
        public bool Use12TonePeaks { get { return G<bool>(); } set { P(value); } }
        public bool UseRawDataFor12Tone { get { return G<bool>(); } set { P(value); } }
        public FragmentSelectionSetpointCollection FragmentSelectionSetpoints { get { return Child<FragmentSelectionSetpointCollection>("FragmentSelectionSetpoints"); } }
        public FragmentCollection Fragments { get { return Child<FragmentCollection>("Fragments"); } }
    }

    public class FragmentSelectionSetpointCollection : DCCollection<FragmentSelectionSetpoint> { }

    public class FragmentSelectionSetpoint : DCNode
    {
        public float LowerMarkerFactor { get { return G<float>(); } set { P(value); } }
        public float PreFragmentFactor { get { return G<float>(); } set { P(value); } }
        public float Offset { get { return G<float>(); } set { P(value); } }
        public float Sigma { get { return G<float>(); } set { P(value); } }
        public float LowerBound { get { return G<float>(); } set { P(value); } }
        public float UpperBound { get { return G<float>(); } set { P(value); } }
        public int Color { get { return G<int>(); } set { P(value); } }
        public string FragmentName { get { return G<string>(); } set { P(value); } }
        public FragmentTypeConstant FragmentType { get { return G<FragmentTypeConstant>(); } set { P(value); } }
        public string CopyOnlyIfResultChannelIs { get { return G<string>(); } set { P(value); } }
    }

    public class DAMRIN : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public bool DecimalRIN { get { return G<bool>(); } set { P(value); } }
        public Version Version { get { return Child<Version>("Version"); } }
        public float ThresholdPrerequisiteConcentration { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomaly5SRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyBaseline { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyFastRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyInterRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyPostRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyPrecursorRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyPreRegion { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyRibosomalRatio { get { return G<float>(); } set { P(value); } }
        public float ThresholdAnomalyUnseen { get { return G<float>(); } set { P(value); } }
    }

    public class Version : DCNode
    {
        public int Major { get { return G<int>(); } set { P(value); } }
        public int Minor { get { return G<int>(); } set { P(value); } }
        public int Revision { get { return G<int>(); } set { P(value); } }
    }

    public class DAMSizing : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public StandardCurveFitConstant StandardCurveFit { get { return G<StandardCurveFitConstant>(); } set { P(value); } }
    }

    public class DAMStandardCurve : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
    }

    public class DAMNoiseCalculation : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public int WindowSize { get { return G<int>(); } set { P(value); } }
        public int WindowStep { get { return G<int>(); } set { P(value); } }
        public float MaximumSlope { get { return G<float>(); } set { P(value); } }
        public float SigmaMultiplier { get { return G<float>(); } set { P(value); } }
    }

    public class DAMNoiseFlagging : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public DCCollection<PeakThreshold> PeakThresholds { get { return Child<DCCollection<PeakThreshold>>("PeakThresholds"); } }
    }

    public class PeakThreshold : DCNode
    {
        public int PeakType { get { return G<int>(); } set { P(value); } }
        public float Threshold { get { return G<float>(); } set { P(value); } }
    }

    public class DAMConcentration : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
    }

    public class DAMPeakPercentOfTotal : DCNode
    {
        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public int NumberOfDecimals { get { return G<int>(); } set { P(value); } }
    }

    public class DAMBaseline : DCNode
    {
        public float StartTime { get { return G<float>(); } set { P(value); } }
        public float EndTime { get { return G<float>(); } set { P(value); } }
    }

    public partial class DAMIntegratorCollection : ChannelCollection<DAMIntegrator> { }

    /// <summary>The peak integration's setpoints for a channel (read by the assay's analysis).</summary>
    public partial class DAMIntegrator : DCNode
    {
        internal ChannelIdConstant Channel
        {
            get { return (ChannelIdConstant)Enum.Parse(typeof(ChannelIdConstant), Key); }
        }

        public bool Apply { get { return G<bool>(); } set { P(value); } }
        public float AreaReject { get { return G<float>(); } set { P(value); } }
        public float InitialSlope { get { return G<float>(); } set { P(value); } }
        public float LowerMarkerStart { get { return G<float>(); } set { P(value); } }
        public float LowerMarkerEnd { get { return G<float>(); } set { P(value); } }
        public float UpperMarkerStart { get { return G<float>(); } set { P(value); } }
        public float UpperMarkerEnd { get { return G<float>(); } set { P(value); } }
    }

    // ---- results ----

    public class DAResultStructures : DCNode
    {
        public ChannelCollection<DARAlignment> DARAlignment { get { return Child<ChannelCollection<DARAlignment>>("DARAlignment"); } }
        public ChannelCollection<DARFragment> DARFragment { get { return Child<ChannelCollection<DARFragment>>("DARFragment"); } }
        public ChannelCollection<DARConcentration> DARConcentration { get { return Child<ChannelCollection<DARConcentration>>("DARConcentration"); } }
        public ChannelCollection<DARRIN> DARRIN { get { return Child<ChannelCollection<DARRIN>>("DARRIN"); } }
        public ChannelCollection<DARSizing> DARSizing { get { return Child<ChannelCollection<DARSizing>>("DARSizing"); } }
        public ChannelCollection<DARStandardCurve> DARStandardCurve { get { return Child<ChannelCollection<DARStandardCurve>>("DARStandardCurve"); } }
        public ChannelCollection<DARNoiseCalculation> DARNoiseCalculation { get { return Child<ChannelCollection<DARNoiseCalculation>>("DARNoiseCalculation"); } }
        public ChannelCollection<DARIntegrator> DARIntegrator { get { return Child<ChannelCollection<DARIntegrator>>("DARIntegrator"); } }
        public ChannelCollection<DARBaseline> DARBaseline { get { return Child<ChannelCollection<DARBaseline>>("DARBaseline"); } }
    }

    public class DARAlignment : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public AlignmentMappingCollection AlignmentMappings { get { return Child<AlignmentMappingCollection>("AlignmentMappings"); } }
    }

    public class AlignmentMappingCollection : DCCollection<AlignmentMapping>
    {
        public AlignmentMapping Add(string key) { return FindOrAdd(key); }
    }

    public class AlignmentMapping : DCNode
    {
        public float From { get { return G<float>(); } set { P(value); } }
        public float To { get { return G<float>(); } set { P(value); } }
    }

    public class DARFragment : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float[] RegionEndpoints { get { return G<float[]>() ?? new float[0]; } set { P(value); } }
        public float rRNAContamination { get { return G<float>(); } set { P(value); } }
        public float rRNARatio { get { return G<float>(); } set { P(value); } }
        public FragmentCollection Fragments { get { return Child<FragmentCollection>("Fragments"); } }
    }

    public class DARConcentration : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float TotalConcentration { get { return G<float>(); } set { P(value); } }
    }

    public class DARRIN : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float RIN { get { return G<float>(); } set { P(value); } }
        public string ResultString { get { return G<string>(); } set { P(value); } }
        public bool FoundAnomaly5SRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyBaseline { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyFastRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyInterRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyPostRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyPrecursorRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyPreRegion { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyRibosomalRatio { get { return G<bool>(); } set { P(value); } }
        public bool FoundAnomalyUnseen { get { return G<bool>(); } set { P(value); } }
    }

    public class DARSizing : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float Intercept { get { return G<float>(); } set { P(value); } }
        public float Slope { get { return G<float>(); } set { P(value); } }
        public float MeanSquareError { get { return G<float>(); } set { P(value); } }
    }

    public class DARStandardCurve : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public LadderPeakCollection LadderPeaks { get { return Child<LadderPeakCollection>("LadderPeaks"); } }
    }

    public class LadderPeakCollection : DCCollection<LadderPeak>
    {
        public LadderPeak Add(string key) { return FindOrAdd(key); }
    }

    public class LadderPeak : DCNode
    {
        public float Area { get { return G<float>(); } set { P(value); } }
        public float FragmentSize { get { return G<float>(); } set { P(value); } }
        public float MigrationTime { get { return G<float>(); } set { P(value); } }
    }

    public class DARNoiseCalculation : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float Noise { get { return G<float>(); } set { P(value); } }
        public float StartTime { get { return G<float>(); } set { P(value); } }
        public float EndTime { get { return G<float>(); } set { P(value); } }
        public float Interval { get { return G<float>(); } set { P(value); } }
    }

    public class DARIntegrator : DCNode
    {
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
        public float TotalArea { get { return G<float>(); } set { P(value); } }
        /// <summary>The peaks in migration order.</summary>
        public PeakMolecularCollection PeaksMolecular { get { return Child<PeakMolecularCollection>("PeaksMolecular"); } }
    }

    public class PeakMolecularCollection : DCCollection<PeakMolecular>
    {
        /// <summary>Adds a peak with the next id (ids start at 0).</summary>
        public PeakMolecular Add()
        {
            int id = this.Select(p => p.PeakId).DefaultIfEmpty(-1).Max() + 1;
            PeakMolecular peak = AddKey(id.ToString(CultureInfo.InvariantCulture));
            peak.PeakId = id;
            return peak;
        }
    }

    public class DARBaseline : DCNode
    {
        public float BaselineNiveau { get { return G<float>(); } set { P(value); } }
        public float BaselineStartNiveau { get { return G<float>(); } set { P(value); } }
        public float BaselineEndNiveau { get { return G<float>(); } set { P(value); } }
    }

    public class PeakMolecular : DCNode
    {
        public int PeakId { get { return G<int>(); } set { P(value); } }
        public PeakType PeakType { get { return G<PeakType>(); } set { P(value); } }
        public string Observations { get { return G<string>(); } set { P(value); } }
        public float Area { get { return G<float>(); } set { P(value); } }
        public float TimeCorrectedArea { get { return G<float>(); } set { P(value); } }
        public float Height { get { return G<float>(); } set { P(value); } }
        public float PeakBaseline { get { return G<float>(); } set { P(value); } }
        public float PeakWidth { get { return G<float>(); } set { P(value); } }
        public float StartTime { get { return G<float>(); } set { P(value); } }
        public float EndTime { get { return G<float>(); } set { P(value); } }
        public float MigrationTime { get { return G<float>(); } set { P(value); } }
        public float AlignedStartTime { get { return G<float>(); } set { P(value); } }
        public float AlignedEndTime { get { return G<float>(); } set { P(value); } }
        public float AlignedMigrationTime { get { return G<float>(); } set { P(value); } }
        public float Concentration { get { return G<float>(); } set { P(value); } }
        public float FragmentSize { get { return G<float>(); } set { P(value); } }
        public float PercentTotal { get { return G<float>(); } set { P(value); } }
        public float MolecularWeightResolution { get { return G<float>(); } set { P(value); } }
        public float SizeResolution { get { return G<float>(); } set { P(value); } }
        public float SignalToNoiseRatio { get { return G<float>(); } set { P(value); } }
    }

    // ---- fragments ----

    public interface IFragment
    {
        float StartTime { get; set; }
        float EndTime { get; set; }
        float FragmentPeakTime { get; set; }
        int StartSize { get; set; }
        int EndSize { get; set; }
        float Area { get; set; }
        string Name { get; set; }
        int Number { get; set; }
        int Color { get; set; }
        float PercentTotal { get; set; }
        FragmentTypeConstant FragmentType { get; set; }
        bool Succeeded { get; set; }
    }

    public class FragmentCollection : DCCollection<Fragment>
    {
        public Fragment Add(int number)
        {
            return AddKey(number.ToString(CultureInfo.InvariantCulture));
        }
    }

    public class Fragment : DCNode, IFragment
    {
        public float StartTime { get { return G<float>(); } set { P(value); } }
        public float EndTime { get { return G<float>(); } set { P(value); } }
        public float FragmentPeakTime { get { return G<float>(); } set { P(value); } }
        public int StartSize { get { return G<int>(); } set { P(value); } }
        public int EndSize { get { return G<int>(); } set { P(value); } }
        public float Area { get { return G<float>(); } set { P(value); } }
        public string Name { get { return G<string>(); } set { P(value); } }
        public int Number { get { return G<int>(); } set { P(value); } }
        public int Color { get { return G<int>(); } set { P(value); } }
        public float PercentTotal { get { return G<float>(); } set { P(value); } }
        public FragmentTypeConstant FragmentType { get { return G<FragmentTypeConstant>(); } set { P(value); } }
        public bool Succeeded { get { return G<bool>(); } set { P(value); } }
    }
}
