/*
 * Aligns a sample's time axis to a reference time axis in one of three ways: to virtual marker
 * times from the assay (global), to the marker peaks of the reference ladder (standard), or, when
 * piecewise alignment is on, by doing the global alignment first and then stretching the processed
 * signal section by section between consecutive time mappings. TransformSample loads settings into
 * the fields via ReadFromDC and resets earlier results. It then computes an Alignment or a list of
 * AlignmentSections, and the Write methods push bias, scale, aligned x-axis values, peak times and
 * widths back into the data container. When another channel holds a co-migrating ladder, that
 * ladder's stored alignment or mappings are reused instead of marker times. The fields carry state
 * between these steps within one call, so the methods depend on the order TransformSample calls
 * them in.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using Agilent.Bioanalyzer.Analysis.Types;
    using System;
    using System.Collections.Generic;
    using System.Globalization;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Agilent.Bioanalyzer.Analysis.Peaks;
    using Agilent.Bioanalyzer.DataContainer;
    using System.Collections.ObjectModel;

    /// <summary>
    /// Transformation VDT_AlignmentNET: aligns the time axis of a sample run to the time axis of the analysis template
    /// </summary>
    [ComVisible(true), ProgId("VDT_AlignmentNET"),
    ComDefaultInterface(typeof(ITransformDisp)),
    Guid("128028AD-B94B-4fb3-8126-41FA21D34903")]
    public class VDT_AlignmentNET : BaseTransformation, ITransformDisp
    {
        #region Fields
        /// <summary>
        /// Alignment to apply to the active sample
        /// </summary>
        private Alignment alignment;

        /// <summary>
        /// Time mappings that feed CreateAlignmentSections and that WritePiecewiseAlignmentResults
        /// writes back to the result structure; they come from the reference ladder or are copied
        /// from the co-migrating ladder's results.
        /// </summary>
        private Collection<TimeMapping> alignmentMappings;

        /// <summary>
        /// Sections built from consecutive pairs of alignmentMappings; their StartTime and EndTime
        /// are compared against aligned peak times, and are unaligned through the global alignment
        /// before being used on the signal.
        /// </summary>
        private List<AlignmentSection> alignmentSections;

        /// <summary>
        /// Data container DAM: alignment
        /// </summary>
        private DAMAlignment damAlignment;

        /// <summary>
        /// Data container DAR: alignment
        /// </summary>
        private DARAlignment darAlignment;

        /// <summary>
        /// Whether alignment should be applied globally
        /// </summary>
        private bool globalAlignment = true;

        /// <summary>
        /// Time at which the lower marker in the embedded DAM occurs, in seconds.
        /// </summary>
        private float globalLowerMarkerTime;

        /// <summary>
        /// Time at which the upper marker in the embedded DAM occurs, in seconds.
        /// </summary>
        private float globalUpperMarkerTime = -1;

        /// <summary>
        /// Resampled signal produced by InterpolatePiecewise; it replaces the sample's processed
        /// signal only when the piecewise path succeeds.
        /// </summary>
        private SignalPointCollection interpolatedSignal;

        /// <summary>
        /// Ladder-type peaks of the active sample; DoPiecewiseAlignment switches each of them to
        /// use its aligned time.
        /// </summary>
        private PeakCollection<DataContainerPeak> ladderPeaks;

        /// <summary>
        /// Time of the lower marker in the local sample, in seconds.
        /// </summary>
        private float localSampleLowerMarkerTime = -1;

        /// <summary>
        /// Time of the upper marker in the local sample, in seconds.
        /// </summary>
        private float localSampleUpperMarkerTime = -1;

        /// <summary>
        /// Limit, in percent, on how far any single section scale may differ from 1; read from the
        /// alignment setpoints.
        /// </summary>
        private float maxAbsoluteSectionScaleDeviation;

        /// <summary>
        /// Limit, in percent, on the change in scale between neighbouring sections, relative to the
        /// earlier section's scale.
        /// </summary>
        private float maxRelativeSectionScaleDeviation;

        /// <summary>
        /// Flag whether to apply the simple piecewise alignment (applicable for curved timescale)
        /// </summary>
        private bool piecewiseAlignment;

        /// <summary>
        /// Sampling period, stepsize along the x axis of the signal.
        /// </summary>
        private float stepX;
        #endregion
        #region Protected Methods (1) 
        /// <summary>
        /// The early returns leave results in different states. An alignment that already succeeded
        /// is kept untouched. A stopped analysis or a cleared Apply flag returns after
        /// ResetResults, so the sample stays at identity alignment with the success flags false. An
        /// exception thrown by an alignment method also leaves that reset state.
        /// </summary>
        protected override void TransformSample()
        {
            if (!this.ReadFromDC())
            {
                return;
            }

            if (this.damAlignment.Succeeded)
            {
                return;
            }

            this.ResetResults();

            if (!this.IsAnalysisRunning)
            {
                return;
            }

            if (!this.damAlignment.Apply)
            {
                return;
            }

            // The piecewise path needs the global alignment first: InterpolatePiecewise maps
            // section times back with this.alignment.Unalign, and WritePiecewiseAlignmentResults
            // picks each peak's section by the aligned time that WriteStandardAlignmentResults has
            // just written.
            if (this.piecewiseAlignment)
            {
                this.DoGlobalAlignment();

                this.WriteStandardAlignmentResults();

                // If the sections are rejected, the global results written above stay in place,
                // along with the warning added to the sample.
                if (this.DoPiecewiseAlignment())
                {
                    this.WritePiecewiseAlignmentResults();
                    return;
                }
            }
            else
            {
                // Global alignment maps onto the assay's virtual marker times; otherwise
                // DoStandardAlignment maps onto the reference ladder's marker peaks.
                if (this.globalAlignment)
                {
                    this.DoGlobalAlignment();

                    this.WriteStandardAlignmentResults();
                    return;
                }

                this.DoStandardAlignment();

                this.WriteStandardAlignmentResults();
            }
        }
        #endregion
        #region Private Methods (10) 

        /// <summary>
        /// Turns n time mappings into n - 1 sections, one per consecutive pair. For mappings
        /// (20→22), (40→41) and (60→63) it yields sections built from (20, 22, 40, 41) and (40, 41,
        /// 60, 63). A single mapping yields an empty list, which AlignmentSectionsAreFeasible then
        /// rejects.
        /// </summary>
        private static List<AlignmentSection> CreateAlignmentSections(IList<TimeMapping> mappings)
        {
            if (mappings == null)
            {
                throw new ArgumentNullException("mappings");
            }

            // With zero mappings the capacity below would be -1, which the List constructor
            // rejects, so the count is checked here with its own message.
            if (mappings.Count < 1)
            {
                throw new ArgumentException("mappings.Count < 1");
            }

            var candidateSections = new List<AlignmentSection>(mappings.Count - 1);

            for (var ii = 0; ii < mappings.Count - 1; ii++)
            {
                candidateSections.Add(new AlignmentSection(mappings[ii].From, mappings[ii].To, mappings[ii + 1].From, mappings[ii + 1].To));
            }

            return candidateSections;
        }

        /// <summary>
        /// Accepts the sections only when every scale stays within both percentage limits; the
        /// first section is compared with itself, so its relative deviation is always 0.
        /// </summary>
        private bool AlignmentSectionsAreFeasible()
        {
            // A single mapping gives no section, and no section cannot align anything.
            if (this.alignmentSections.Count == 0)
            {
                return false;
            }

            var prev = this.alignmentSections[0];

            foreach (var section in this.alignmentSections)
            {
                // For example, a scale of 1.03 gives an absolute deviation of 3 percent.
                var absDeviation = Math.Abs(1f - section.Scale) * 100f;

                if (absDeviation > this.maxAbsoluteSectionScaleDeviation)
                {
                    return false;
                }

                // Compares each section with the one before it: scales 1.02 then 0.98 give |1.02 -
                // 0.98| / 1.02 * 100 ≈ 3.9 percent.
                var relDeviation = Math.Abs(prev.Scale - section.Scale) / prev.Scale * 100f;

                if (relDeviation > this.maxRelativeSectionScaleDeviation)
                {
                    return false;
                }

                prev = section;
            }

            return true;
        }

        /// <summary>
        /// Sets this.alignment from the co-migrating ladder if there is one, otherwise from the
        /// sample's marker times and the assay's virtual marker times.
        /// </summary>
        private void DoGlobalAlignment()
        {
            if (this.UseResultsFromCoMigratingLadder())
            {
                this.alignment = this.AlignmentOfCoMigratingLadder();
                return;
            }

            // A negative time is the sentinel ReadFromDC stores when the marker peak is absent.
            if (this.localSampleLowerMarkerTime < 0)
            {
                throw new AnalysisException("No lower marker found");
            }

            // Without an upper marker only the lower marker pair is passed, with zeros for the
            // second pair.
            this.alignment = this.localSampleUpperMarkerTime < 0 ? 
                new Alignment(this.localSampleLowerMarkerTime, this.globalLowerMarkerTime, 0, 0) :
                new Alignment(this.localSampleLowerMarkerTime, this.globalLowerMarkerTime, this.localSampleUpperMarkerTime, this.globalUpperMarkerTime);
        }

        /// <summary>
        /// Returns false without touching the signal when the sections fail the feasibility check;
        /// CreateAlignmentSections throws if there are no mappings.
        /// </summary>
        private bool DoPiecewiseAlignment()
        {
            foreach (var peak in this.ladderPeaks)
            {
                peak.UseAlignedTime = true;
            }

            // Mappings come from the co-migrating ladder's result structure when that ladder runs
            // on another channel, otherwise from the reference ladder.
            this.alignmentMappings = this.UseResultsFromCoMigratingLadder() ? 
                this.AlignmentMappingsOfCoMigratingLadder() : 
                this.ActiveSample.Ladder.AlignmentMappings;

            this.alignmentSections = CreateAlignmentSections(this.alignmentMappings);

            if (!this.AlignmentSectionsAreFeasible())
            {
                // The warning flag depends on whether the sample is itself a ladder.
                this.ActiveSample.Errors.AddWarning(
                    this.ActiveSample.IsLadder ? Flag.PiecewiseAlignmentErrorInLadder : Flag.PiecewiseAlignmentErrorInSample, 
                    this.ActiveSample.SetpointChannel, 
                    this.ActiveSample.ResultChannel);

                return false;
            }

            this.interpolatedSignal = this.InterpolatePiecewise();
            return true;
        }

        /// <summary>
        /// Like DoGlobalAlignment, but the targets are the reference ladder's marker times rather
        /// than the assay's virtual markers, and a ladder without the needed marker throws.
        /// </summary>
        private void DoStandardAlignment()
        {
            if (this.UseResultsFromCoMigratingLadder())
            {
                this.alignment = this.AlignmentOfCoMigratingLadder();
                return;
            }

            if (this.localSampleLowerMarkerTime < 0)
            {
                throw new AnalysisException("No lower marker found");
            }

            var ladderLowerMarker = this.ActiveSample.Ladder.Peaks.GetLowerMarker();

            if (ladderLowerMarker == null)
            {
                throw new AnalysisException("No lower marker found in reference ladder");
            }

            if (this.localSampleUpperMarkerTime < 0)
            {
                // Without an upper marker the lower pair is passed as the second pair of
                // arguments, with zeros as the first.
                this.alignment = new Alignment(0f, 0f, this.localSampleLowerMarkerTime, ladderLowerMarker.Time);
            }
            else
            {
                // The ladder's upper marker is only looked up when the sample itself has one.
                var ladderUpperMarker = this.ActiveSample.Ladder.Peaks.GetUpperMarker();

                if (ladderUpperMarker == null)
                {
                    throw new AnalysisException("No upper marker found in reference ladder");
                }

                this.alignment = new Alignment(this.localSampleLowerMarkerTime, ladderLowerMarker.Time, this.localSampleUpperMarkerTime, ladderUpperMarker.Time);
            }
        }

        /// <summary>
        /// Builds a scale for each point of the processed signal, then rebuilds its unaligned x
        /// values by summing stepX times each point's scale, and finally resamples onto the regular
        /// stepX grid. Points not covered by any section keep scale 1.
        /// </summary>
        private SignalPointCollection InterpolatePiecewise()
        {
            if (this.alignmentSections.Count < 1)
            {
                throw new ArgumentException("this.alignmentSections.Count < 1");
            }

            var result = this.ActiveSample.Signal.ProcessedSignal;
            // UseAligned is turned off before points are looked up and rewritten by their
            // unaligned x values.
            result.UseAligned = false;

            var scalesPerTimepoint = new float[result.Count];

            for (var index = 0; index < result.Count; index++)
            {
                scalesPerTimepoint[index] = 1.0f;
            }

            var firstSectionStart = int.MaxValue;

            foreach (var section in this.alignmentSections)
            {
                // Section times are aligned times, so they are mapped back through the global
                // alignment before being located in the signal.
                var startTime = this.alignment.Unalign(section.StartTime);
                var endTime = this.alignment.Unalign(section.EndTime);

                // Adding 1 to the start index gives the point nearest a shared boundary to the
                // earlier section, whose end index includes it, so two neighbouring sections never
                // both claim it.
                var currentSectionStart = result.FindNearestIndex(startTime) + 1;
                var currentSectionEnd = result.FindNearestIndex(endTime);

                // Both ends are clamped to the signal's index range.
                if (currentSectionStart < 0)
                {
                    currentSectionStart = 0;
                }

                if (currentSectionEnd >= result.Count)
                {
                    currentSectionEnd = result.Count - 1;
                }

                // firstSectionStart ends as the lowest start index of any section; the Count check
                // above guarantees that it gets set.
                if (currentSectionStart < firstSectionStart)
                {
                    firstSectionStart = currentSectionStart;
                }

                // A later section overwrites earlier scales wherever their index ranges overlap.
                for (var i = currentSectionStart; i <= currentSectionEnd; i++)
                {
                    scalesPerTimepoint[i] = section.Scale;
                }
            }

            // The running time starts from the point just before the first section, so that point
            // and all earlier points keep their original x values.
            var curTime = firstSectionStart > 0 ? result[firstSectionStart - 1].UnalignedX : result[firstSectionStart].UnalignedX; //initial time

            for (var i = firstSectionStart; i < result.Count; i++)
            {
                // Each step is stretched by the local scale: with stepX 0.05 and scale 1.1,
                // consecutive points end up 0.055 apart.
                curTime += this.stepX * scalesPerTimepoint[i];
                result[i].UnalignedX = curTime;
            }

            // ResampleUnaligned brings the stretched points back onto an even stepX spacing.
            return result.ResampleUnaligned(this.stepX, true);
        }

        /// <summary>
        /// Sets member variables.
        /// </summary>
        private bool ReadFromDC()
        {
            this.stepX = this.ActiveSample.Signal.StepX;

            this.damAlignment = this.ActiveSample.SampleSetpoints.DAMAlignment.ItemEnsure(this.SetpointChannel);
            this.darAlignment = this.ActiveSample.ResultStructures.DARAlignment.ItemEnsure(this.ResultChannel);

            this.globalAlignment = this.Assay.DAMAssayInfoMolecular.GlobalAlignment;
            this.piecewiseAlignment = this.Assay.DAMAssayInfoMolecular.PiecewiseAlignment;

            this.globalLowerMarkerTime = this.Assay.DAMAssayInfoMolecular.VirtualLowerMarkerTime;
            this.globalUpperMarkerTime = this.Assay.DAMAssayInfoMolecular.VirtualUpperMarkerTime;

            var lowerMarker = this.ActiveSample.Peaks.GetLowerMarker();
            var upperMarker = this.ActiveSample.Peaks.GetUpperMarker();
            // A missing marker peak is stored as -1, the sentinel that the alignment methods test
            // with < 0.
            this.localSampleLowerMarkerTime = lowerMarker != null ? lowerMarker.Time : -1;
            this.localSampleUpperMarkerTime = upperMarker != null ? upperMarker.Time : -1;

            // Only ladder-type peaks are kept, for DoPiecewiseAlignment.
            this.ladderPeaks = this.ActiveSample.Peaks.AllOfType(PeakType.Ladder);

            this.maxAbsoluteSectionScaleDeviation = this.damAlignment.MaxAbsoluteSectionScaleDeviation;
            this.maxRelativeSectionScaleDeviation = this.damAlignment.MaxRelativeSectionScaleDeviation;

            return true;
        }

        /// <summary>
        /// True when the sample carries a ladder on a channel other than both the setpoint and the
        /// result channel.
        /// </summary>
        private bool UseResultsFromCoMigratingLadder()
        {
            return this.ActiveSample.ContainsLadder &&
            this.ActiveSample.LadderChannel != this.SetpointChannel &&
            this.ActiveSample.LadderChannel != this.ResultChannel;
        }

        /// <summary>
        /// Reuses the bias and scale currently stored on the ladder channel's signal data, so the
        /// result reflects that channel's alignment only if it was processed before this one.
        /// </summary>
        private Alignment AlignmentOfCoMigratingLadder()
        {
            var signalDataLadder = this.ActiveSample.DetectorChannels[this.ActiveSample.LadderChannel].SignalData;
            return new Alignment(signalDataLadder.AlignmentBias, signalDataLadder.AlignmentScale);
        }

        /// <summary>
        /// Builds new TimeMapping objects from the From and To of each stored ladder mapping,
        /// keeping the stored order.
        /// </summary>
        private Collection<TimeMapping> AlignmentMappingsOfCoMigratingLadder()
        {
            var darAlignmentLadder = this.ActiveSample.ResultStructures.DARAlignment[this.ActiveSample.LadderChannel];
            var timeMappingsLadder = new Collection<TimeMapping>();

            foreach (var mapping in darAlignmentLadder.AlignmentMappings)
            {
                timeMappingsLadder.Add(new TimeMapping { From = mapping.From, To = mapping.To });
            }

            return timeMappingsLadder;
        }

        /// <summary>
        /// Initializes member variables.
        /// </summary>
        private void ResetResults()
        {
            // Both success flags are cleared first, so any early return or exception in
            // TransformSample leaves the channel marked as not aligned.
            this.damAlignment.Succeeded = false;
            this.darAlignment.Succeeded = false;

            // delete any alignment mapping results from previous run
            this.darAlignment.AlignmentMappings.DeleteAll();

            // Puts the result channel back to identity alignment: bias 0, scale 1, and aligned
            // start and step equal to the raw ones.
            var signalData = this.ActiveSample.DetectorChannels.ItemEnsure(this.ResultChannel).SignalData;
            signalData.AlignmentBias = 0.0F;
            signalData.AlignmentScale = 1.0F;
            signalData.XStartAligned = signalData.XStart;
            signalData.XStepAligned = signalData.XStep;
        }

        /// <summary>
        /// Stores the mappings, replaces the processed signal with the interpolated one, and
        /// re-aligns each peak through the section that contains its globally aligned time.
        /// </summary>
        private void WritePiecewiseAlignmentResults()
        {
            this.darAlignment.AlignmentMappings.DeleteAll();

            var i = 0;
            foreach (var timeMapping in this.alignmentMappings)
            {
                // Entries are keyed by their position as "0", "1" and so on, formatted with the
                // invariant culture.
                var alignmentMapping = this.darAlignment.AlignmentMappings.Add(i.ToString(CultureInfo.InvariantCulture));
                alignmentMapping.From = timeMapping.From;
                alignmentMapping.To = timeMapping.To;
                i++;
            }

            if (this.interpolatedSignal == null || this.alignmentMappings == null)
            {
                return;
            }

            this.ActiveSample.Signal.ProcessedSignal = this.interpolatedSignal;

            // Peaks whose aligned time lies outside every section keep the global alignment
            // written by WriteStandardAlignmentResults.
            foreach (var peak in this.ActiveSample.Peaks)
            {
                var currentTime = peak.AlignedTime;

                foreach (var section in this.alignmentSections)
                {
                    // Bounds are inclusive, and the break below means a peak exactly on a shared
                    // boundary uses the earlier section.
                    if (currentTime < section.StartTime || currentTime > section.EndTime)
                    {
                        continue;
                    }

                    peak.AlignedTime = section.Align(currentTime);
                    // Start and end times go through the same section as the peak's centre, even
                    // if they lie in a neighbouring one.
                    peak.AlignedStartTime = section.Align(peak.AlignedStartTime);
                    peak.AlignedEndTime = section.Align(peak.AlignedEndTime);
                    // Width is multiplied in place by the section scale, on top of the global
                    // scale already applied.
                    peak.Width *= section.Scale;

                    break;
                }
            }

            // Only this path sets darAlignment.Succeeded; WriteStandardAlignmentResults sets only
            // the DAM flag.
            this.damAlignment.Succeeded = true;
            this.darAlignment.Succeeded = true;
        }

        /// <summary>
        /// Writes the global or standard alignment to the result channel's signal data and to every
        /// peak; does nothing if no alignment was computed.
        /// </summary>
        private void WriteStandardAlignmentResults()
        {
            if (this.alignment == null)
            {
                return;
            }

            var signalData = this.ActiveSample.DetectorChannels.ItemEnsure(this.ResultChannel).SignalData;
            signalData.AlignmentBias = this.alignment.Bias;
            signalData.AlignmentScale = this.alignment.Scale;
            // Aligned x = bias + raw x * scale: with XStart 0, XStep 0.05, bias 1.2 and scale 1.1,
            // XStartAligned is 1.2 and XStepAligned is 0.055.
            signalData.XStartAligned = this.alignment.Bias + signalData.XStart * this.alignment.Scale;
            signalData.XStepAligned = signalData.XStep * this.alignment.Scale;

            foreach (var peak in this.ActiveSample.Peaks)
            {
                // Peak times are derived from the raw times each run, while Width is scaled from
                // its current value.
                peak.AlignedTime = this.alignment.Align(peak.RawTime);
                peak.AlignedStartTime = this.alignment.Align(peak.RawStartTime);
                peak.AlignedEndTime = this.alignment.Align(peak.RawEndTime);
                peak.Width *= this.alignment.Scale;
            }

            this.damAlignment.Succeeded = true;
        }
        #endregion
    }
}
