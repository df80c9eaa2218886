/*
 * Wraps a data-container sample for analysis, exposing its signals, integration results,
 * setpoints, errors, standard curve and result flag through one object. The selected channels
 * drive most members. Setting SetpointChannel loads the signal and common settings, and setting
 * ResultChannel binds the integrator result. Both must be set before Peaks, TotalArea,
 * UseAlignedTime, the analysis ranges, Baseline or StandardCurve are read. Peaks are built from
 * the integrator on first read and cached.
 */
using System.Drawing;
using System.Globalization;
using System.Linq;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.DataContainer;
using DCEnum = Agilent.Bioanalyzer.DataContainer.DCEnum;
using DCSample = Agilent.Bioanalyzer.DataContainer.Sample;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    public class Sample
    {
        private DAMCommon damCommon;
        private DCEnum.ChannelIdConstant resultChannel;
        private readonly DCSample sample;
        private DCEnum.ChannelIdConstant setpointChannel;
        private readonly bool useTimeCorrection;
        private PeakCollection<DataContainerPeak> peaks;
        private readonly Ladder ladder;

        /// <summary>
        /// A null sample raises AnalysisException. Signal, Integrator and the common settings stay
        /// unset until the channel setters run.
        /// </summary>
        public Sample(DCSample sample, Ladder ladder, bool useTimeCorrection)
        {
            if (sample == null)
                throw new AnalysisException("sample");
            this.sample = sample;
            this.Key = this.sample.Index;
            this.useTimeCorrection = useTimeCorrection;
            this.DetectorChannels = this.sample.DASignals.DetectorChannels;
            this.Currents = this.sample.DASignals.Currents;
            this.Voltages = this.sample.DASignals.Voltages;
            this.ladder = ladder;
        }

        public DCSample DataContainerSample
        {
            get { return this.sample; }
        }

        public bool IsLadder
        {
            get { return this.sample.Category == DCEnum.SampleCategoryConstant.SampleCategory_Ladder; }
        }

        /// <summary>
        /// True only for the origin under which Ladder copies ladder peaks from this sample itself
        /// instead of from a reference or interpolated ladder.
        /// </summary>
        public bool ContainsLadder
        {
            get { return this.sample.LadderOrigin == DCEnum.LadderOriginConstant.ladderOrigin_MeasuredLadder_IfAvailable; }
        }

        public DCEnum.ChannelIdConstant LadderChannel
        {
            get { return this.sample.LadderChannel; }
        }

        public Ladder Ladder
        {
            get { return this.ladder; }
        }

        public bool IsAcquired
        {
            get { return this.sample.DataStatus.FinishedDataAcq; }
        }

        public Signal Signal { get; private set; }

        public int Key { get; private set; }
        
        /// <summary>
        /// Reads and writes go straight to the integrator bound by ResultChannel.
        /// </summary>
        public float TotalArea
        {
            get { return this.Integrator.TotalArea; }
            set { this.Integrator.TotalArea = value; }
        }

        public string Name
        {
            get { return this.sample.Name; }
        }

        public DAResultStructures ResultStructures
        {
            get { return this.sample.DAResultStructures; }
        }

        public DASampleSetpoints SampleSetpoints
        {
            get { return this.sample.DASampleSetpoints; }
        }

        /// <summary>
        /// Returns null unless the setpoint channel has baseline settings and the result channel
        /// has a baseline result. The baseline is built on the processed signal loaded by
        /// SetpointChannel.
        /// </summary>
        public Baseline Baseline
        {
            get
            {
                var baseline = this.SampleSetpoints.DAMBaseline;
                var baselineResult = this.ResultStructures.DARBaseline;
                if (baseline.Exists(this.setpointChannel) && baselineResult.Exists(this.resultChannel))
                {
                    return new Baseline(this.Signal.ProcessedSignal,
                                 baseline.Item(this.setpointChannel),
                                 baselineResult.Item(this.resultChannel));
                }
                return null;
            }
        }

        public DetectorChannelCollection DetectorChannels { get; private set; }

        public SignalCurrentCollection Currents { get; private set; }

        public SignalVoltageCollection Voltages { get; private set; }

        public DARIntegrator Integrator { get; private set; }

        /// <summary>
        /// Unlike Ladder, all integrated peaks are kept, not only ladder peaks. A failed
        /// integration or a null peak list yields an empty collection, and that empty collection is
        /// cached as well.
        /// </summary>
        public PeakCollection<DataContainerPeak> Peaks
        {
            get
            {
                if (this.peaks != null)
                    return this.peaks;

                this.peaks = new SimplePeakCollection<DataContainerPeak>();
                if (this.Integrator.Succeeded && this.Integrator.PeaksMolecular != null)
                {
                    foreach (PeakMolecular peak in this.Integrator.PeaksMolecular)
                    {
                        // Each peak takes the time-correction choice given at construction and the
                        // aligned-time setting of the current setpoint channel.
                        this.peaks.Add(new DataContainerPeak(peak, this.useTimeCorrection, this.UseAlignedTime));
                    }
                }
                return this.peaks;
            }
        }

        public bool UseAlignedTime
        {
            get { return this.damCommon.UseAlignedTime; }
        }

        public float MinAnalysisRange
        {
            get { return this.damCommon.MinAnalysisRange; }
        }

        public float MaxAnalysisRange
        {
            get { return this.damCommon.MaxAnalysisRange; }
        }

        public DCEnum.ChannelIdConstant SetpointChannel
        {
            get { return this.setpointChannel; }
            // Signal is replaced only when the detector channel exists; otherwise the previous
            // Signal is kept, while the common settings are always reloaded for the new channel.
            set
            {
                this.setpointChannel = value;
                if (this.DetectorChannels.Exists(this.setpointChannel))
                    this.Signal = new Signal(this.DetectorChannels.Item(this.setpointChannel).SignalData);

                this.damCommon = this.sample.DASampleSetpoints.DAMCommon.Item(setpointChannel);
            }
        }

        public DCEnum.ChannelIdConstant ResultChannel
        {
            get { return this.resultChannel; }
            set
            {
                this.resultChannel = value;
                // Rebinds Integrator through ItemEnsure on the result structures, so Peaks and
                // TotalArea follow this channel.
                this.Integrator = this.ResultStructures.DARIntegrator.ItemEnsure(resultChannel);
            }
        }

        public bool HasErrors
        {
            get
            {
                // Only error severity counts here; warnings are reported separately by
                // HasWarnings.
                return (from error in this.Errors
                        where error.Severity == DCEnum.SeverityConstant.Severity_Error
                        select error).Any();
            }
        }

        public bool HasWarnings
        {
            get
            {
                return (from error in this.Errors
                        where error.Severity == DCEnum.SeverityConstant.Severity_Warning
                        select error).Any();
            }
        }

        public ErrorCollection Errors
        {
            get { return this.sample.Errors; }
        }

        public StandardCurvePointCollection StandardCurve
        {
            get
            {
                // An empty collection stands for both a missing result and a failed standard
                // curve.
                var darCalibration = this.ResultStructures.DARStandardCurve;
                if (!darCalibration.Exists(this.resultChannel))
                    return new StandardCurvePointCollection();

                var darStandardCurve = darCalibration.Item(this.resultChannel);
                if (!darStandardCurve.Succeeded)
                    return new StandardCurvePointCollection();

                return new StandardCurvePointCollection(darStandardCurve.LadderPeaks);
            }
            // Marks the curve failed and clears its ladder peaks before writing. A null value
            // leaves the curve empty and failed, and Succeeded is set back to true only after
            // every point has been added. Each point is stored under its position as an
            // invariant-culture key ("0", "1", ...).
            set
            {
                var darCalibration = this.ResultStructures.DARStandardCurve;
                var darStandardCurve = darCalibration.ItemEnsure(this.resultChannel);
                darStandardCurve.Succeeded = false;
                var ladderPeaks = this.ResultStructures.DARStandardCurve.Item(this.resultChannel).LadderPeaks;
                 ladderPeaks.DeleteAll();
                if (value == null)
                    return;
                for (int i = 0; i < value.Count; i++)
                {
                    var standardCurvePoint = value[i];
                    var ladderPeak = ladderPeaks.Add(i.ToString(CultureInfo.InvariantCulture));
                    ladderPeak.MigrationTime = standardCurvePoint.Time;
                    ladderPeak.FragmentSize = standardCurvePoint.Size;
                    ladderPeak.Area = standardCurvePoint.Area;
                }
                darCalibration.Item(this.resultChannel).Succeeded = true;
            }
        }

        public Color ResultColor
        {
            get
            {
                // The stored integer packs red in the low byte, green in the next and blue in the
                // third. For example, 0x302010 unpacks to R 0x10, G 0x20, B 0x30. The
                // three-argument FromArgb gives full alpha.
                int guiColor = sample.ResultFlagColor;
                return Color.FromArgb(guiColor & 0xFF,
                                      (guiColor >> 8) & 0xFF, 
                                      (guiColor >> 16) & 0xFF);
            }
            set
            {
                // Packs the colour in the same byte order as the getter reads it, and the alpha
                // channel is dropped.
                sample.ResultFlagColor = value.R + 256 * value.G + 256 * 256 * value.B;
            }
        }

        public string ResultText
        {
            get
            {
                return sample.ResultFlagCommonLabel;
            }
            set
            {
                sample.ResultFlagCommonLabel = value;
            }
        }
    }
}
