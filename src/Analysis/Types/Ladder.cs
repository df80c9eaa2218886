/*
 * Builds the ladder peaks and time-alignment mappings used to size a sample, and the sample's
 * ladder origin decides where they come from. For a measured ladder, peaks are copied from the
 * reference ladder sample named by the assay info. For the "if available" origin they are copied
 * from the active sample itself. For interpolation, the nearest finished ladder samples on each
 * side of the active sample are found by index, and their peaks or mappings are blended linearly
 * by the sample's position between them. Peaks are computed once and cached, while alignment
 * mappings are recomputed on every read.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Linq;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.DataContainer;
using DCEnum = Agilent.Bioanalyzer.DataContainer.DCEnum;
using DCSample = Agilent.Bioanalyzer.DataContainer.Sample;
using DCSampleCollection = Agilent.Bioanalyzer.DataContainer.SampleCollection;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    public class Ladder
    {
        /// <summary>
        /// Selects the strategy in both Peaks and AlignmentMappings; it is copied from the sample
        /// at construction, so later changes on the sample are not seen here.
        /// </summary>
        private readonly DCEnum.LadderOriginConstant ladderOrigin;
        private readonly DCEnum.ChannelIdConstant ladderChannel;
        private readonly DCSampleCollection samples;
        private readonly DCSample activeSample;
        private readonly DCSample referenceLadder;
        /// <summary>
        /// Defined ladder fragments in order; every non-empty set of copied ladder peaks must have
        /// exactly this many entries, and sizes are assigned by position.
        /// </summary>
        private readonly LadderPeakDefinition[] ladderSizes;
        private readonly bool useTimeCorrection;
        private readonly bool useAlignedTime;

        /// <summary>
        /// The reference ladder is looked up once by the assay's ladder key and stays the fallback
        /// neighbour when GetSurroundingLadders finds no ladder on a side.
        /// </summary>
        public Ladder(DCSampleCollection samples, DCSample sample, DAMAssayInfoMolecular assayInfoMolecular)
        {
            this.ladderOrigin = sample.LadderOrigin;
            this.ladderChannel = sample.LadderChannel;
            this.samples = samples;
            this.activeSample = sample;
            this.referenceLadder = this.samples.Item(assayInfoMolecular.LadderKey);
            this.ladderSizes = assayInfoMolecular.LadderPeaks;
            this.useTimeCorrection = assayInfoMolecular.UseTimeCorrectedAreas;
            // Ladder peaks read by this class use aligned times in every case.
            this.useAlignedTime = true;
        }

        /// <summary>
        /// Computed on first read and cached; if GetLadderPeaks throws, nothing is cached, so the
        /// next read tries again.
        /// </summary>
        public PeakCollection<ISizeablePeak> Peaks
        {
            get
            {
                if (this.peaks == null)
                    this.peaks = this.GetLadderPeaks();
                return this.peaks;
            }
        } private PeakCollection<ISizeablePeak> peaks;

        /// <summary>
        /// Not cached: each read rebuilds the mappings, so a read after the underlying results
        /// change reflects them.
        /// </summary>
        public Collection<TimeMapping> AlignmentMappings
        {
            get
            {
                switch (this.ladderOrigin)
                {
                    case DCEnum.LadderOriginConstant.ladderOrigin_MeasuredLadder:
                        return this.GenerateAlignmentMappings();
                    case DCEnum.LadderOriginConstant.ladderOrigin_InterpolateLadder:
                        return this.InterpolateAlignmentMappings();
                    case DCEnum.LadderOriginConstant.ladderOrigin_MeasuredLadder_IfAvailable:    //standard fits MeasuredLadder - if CMeasuredLadder is not acquired the assay does not have a default ladder and will thus not get valid alignment mappings
                        return this.GenerateAlignmentMappings();
                    default:
                        throw new InvalidOperationException("this.ladderOrigin unknown");
                }
            }
        }

        /// <summary>
        /// Blends each left/right peak pair linearly, with the fraction equal to the active
        /// sample's distance from the left ladder over the ladder spacing. Returns an empty
        /// collection when the two sides differ in count or do not match the defined ladder.
        /// Example: ladders at indices 2 and 6 with the active sample at 3 give 1/4 = 0.25, so a
        /// peak time of 20 on the left and 24 on the right becomes 21. A zero spacing gives
        /// fraction 0, which reproduces the left ladder's values.
        /// </summary>
        private static SimplePeakCollection<ISizeablePeak> GetInterpolatedPeaks(LadderPeakDefinition[] definedLadderPeaks, PeakCollection<ISizeablePeak> leftNeighboringLadderPeaks, PeakCollection<ISizeablePeak> rightNeighboringLadderPeaks, uint distanceBetweenLeftAndRightLadder, uint distanceBetweenLeftLadderAndActiveSample)
        {
            var result = new SimplePeakCollection<ISizeablePeak>();
            if (leftNeighboringLadderPeaks.Count != rightNeighboringLadderPeaks.Count)
                return result;
            if (leftNeighboringLadderPeaks.Count != definedLadderPeaks.Length)
                return result;
            //calculate distanceFraction
            var distanceFraction = distanceBetweenLeftAndRightLadder > 0 ? (float)distanceBetweenLeftLadderAndActiveSample / distanceBetweenLeftAndRightLadder : 0;
            result.Clear();
            for (int i = 0; i < leftNeighboringLadderPeaks.Count; i++)
            {
                var leftNeighbor = leftNeighboringLadderPeaks[i];
                var rightNeighbor = rightNeighboringLadderPeaks[i];
                float width = leftNeighbor.Width;
                float height = leftNeighbor.Height;
                float startTime = leftNeighbor.StartTime;
                float endTime = leftNeighbor.EndTime;
                float area = leftNeighbor.Area;
                float time = leftNeighbor.Time;
                float interpolatedWidth = width + distanceFraction * (rightNeighbor.Width - width);
                float interpolatedTime = time + distanceFraction * (rightNeighbor.Time - time);
                float interpolatedHeight = height + distanceFraction * (rightNeighbor.Height - height);
                float interpolatedArea = area + distanceFraction * (rightNeighbor.Area - area);
                float interpolatedEndTime = endTime + distanceFraction * (rightNeighbor.EndTime - endTime);
                float interpolatedStartTime = startTime + distanceFraction * (rightNeighbor.StartTime - startTime);
                // The fragment size comes from the assay definition, not from either neighbour, so
                // both sides must list peaks in the same order as the definition.
                float fragmentSize = definedLadderPeaks[i].Size;
                // The interpolated flag is added to the left peak's type so that consumers can
                // tell these peaks apart from measured ones.
                result.Add(new SizeablePeak(leftNeighbor.PeakType | PeakType.Peak_is_interpolated, interpolatedWidth, interpolatedTime, interpolatedHeight,
                                                                    interpolatedArea, interpolatedEndTime, interpolatedStartTime, fragmentSize));
            }
            return result;
        }

        /// <summary>
        /// Same linear blend as GetInterpolatedPeaks, applied to each From/To pair. Only a count
        /// mismatch between the two sides yields an empty result; there is no check against the
        /// defined ladder.
        /// </summary>
        private static Collection<TimeMapping> GetInterpolatedAlignmentMappings(IList<TimeMapping> leftNeighboringAlignmentMappings, IList<TimeMapping> rightNeighboringAlignmentMappings, uint distanceBetweenLeftAndRightLadder, uint distanceBetweenLeftLadderAndActiveSample)
        {
            var result = new Collection<TimeMapping>();
            if (leftNeighboringAlignmentMappings.Count != rightNeighboringAlignmentMappings.Count)
                return result;
            //calculate distanceFraction
            var distanceFraction = distanceBetweenLeftAndRightLadder > 0 ? (float)distanceBetweenLeftLadderAndActiveSample / distanceBetweenLeftAndRightLadder : 0;
            for (int i = 0; i < leftNeighboringAlignmentMappings.Count; i++)
            {
                var leftNeighbor = leftNeighboringAlignmentMappings[i];
                var rightNeighbor = rightNeighboringAlignmentMappings[i];

                float interpolatedFrom = leftNeighbor.From + distanceFraction * (rightNeighbor.From - leftNeighbor.From);
                float interpolatedTo = leftNeighbor.To + distanceFraction * (rightNeighbor.To - leftNeighbor.To);
                result.Add(new TimeMapping {From = interpolatedFrom, To = interpolatedTo});
            }
            return result;
        }

        /// <summary>
        /// Note that an unknown origin raises AnalysisException here but InvalidOperationException
        /// in AlignmentMappings.
        /// </summary>
        private PeakCollection<ISizeablePeak> GetLadderPeaks()
        {
            switch (this.ladderOrigin)
            {
                case DCEnum.LadderOriginConstant.ladderOrigin_MeasuredLadder:
                    return this.CopyPeaksFromSample(this.referenceLadder);
                case DCEnum.LadderOriginConstant.ladderOrigin_InterpolateLadder:
                    return this.InterpolatePeaks();
                case DCEnum.LadderOriginConstant.ladderOrigin_MeasuredLadder_IfAvailable:
                    // With this origin the active sample supplies its own ladder peaks.
                    return this.CopyPeaksFromSample(this.activeSample);
                default:
                    throw new AnalysisException("this.ladderOrigin unknown");
            }
        }

        private PeakCollection<ISizeablePeak> InterpolatePeaks()
        {
            DCSample leftLadder, rightLadder;
            uint distanceBetweenLeftAndRightLadder, distanceBetweenLeftLadderAndActiveSample;
            // Both interpolation paths share this lookup, so peaks and mappings are blended from
            // the same two ladders with the same fraction.
            this.GetSurroundingLadders(out leftLadder, out rightLadder, out distanceBetweenLeftAndRightLadder, out distanceBetweenLeftLadderAndActiveSample);

            // Either side may come back empty when its integration is missing or failed;
            // GetInterpolatedPeaks then returns an empty result unless the defined ladder is also
            // empty.
            var leftClosestLadderPeaks = this.CopyPeaksFromSample(leftLadder);
            var rightClosestLadderPeaks = this.CopyPeaksFromSample(rightLadder);

            //interpolate peaks of the closest ladder; this is done even if leftLadder == rightLadder (distanceFraction == 0) to make sure interpolated peaks (time-)aligned
            return GetInterpolatedPeaks(this.ladderSizes, leftClosestLadderPeaks, rightClosestLadderPeaks, distanceBetweenLeftAndRightLadder, distanceBetweenLeftLadderAndActiveSample);
        }

        private Collection<TimeMapping> InterpolateAlignmentMappings()
        {
            DCSample leftLadder, rightLadder;
            uint distanceBetweenLeftAndRightLadder, distanceBetweenLeftLadderAndActiveSample;
            this.GetSurroundingLadders(out leftLadder, out rightLadder, out distanceBetweenLeftAndRightLadder, out distanceBetweenLeftLadderAndActiveSample);

            var leftClosestLadderAlignmentMappings = this.CopyAlignmentMappingsFromSample(leftLadder);
            var rightClosestLadderAlignmentMappings = this.CopyAlignmentMappingsFromSample(rightLadder);

            //interpolate alignment mappings of the closest ladder; this is done even if leftLadder == rightLadder (distanceFraction == 0)
            return GetInterpolatedAlignmentMappings(leftClosestLadderAlignmentMappings, rightClosestLadderAlignmentMappings, distanceBetweenLeftAndRightLadder, distanceBetweenLeftLadderAndActiveSample);
        }

        /// <summary>
        /// Returns an empty collection when the channel has no integrator result or the integration
        /// failed, and skips the count check in those cases. Otherwise it keeps only peaks typed as
        /// ladder peaks and throws when their count differs from the defined ladder.
        /// </summary>
        private PeakCollection<ISizeablePeak> CopyPeaksFromSample(DCSample ladderSample)
        {
            var result = new SimplePeakCollection<ISizeablePeak>();
            var collDARIntegrator = ladderSample.DAResultStructures.DARIntegrator;
            if (!collDARIntegrator.Exists(this.ladderChannel))
                return result;

            var darIntegrator = collDARIntegrator.Item(this.ladderChannel);
            if (!darIntegrator.Succeeded || darIntegrator.PeaksMolecular == null)
                return result;

            foreach (PeakMolecular peakMolecular in darIntegrator.PeaksMolecular)
            {
                var peak = new DataContainerPeak(peakMolecular, this.useTimeCorrection, this.useAlignedTime);
                if (peak.IsType(PeakType.Ladder))
                    result.Add(peak);
            }
            if (result.Count != this.ladderSizes.Length)
                throw new AnalysisException(Flag.LadderPeaksCountMismatch);

            // Assigns sizes by position: the i-th ladder peak gets the i-th defined size, which
            // relies on the integrator listing ladder peaks in the definition's order.
            for (int i = 0; i < this.ladderSizes.Length; i++)
            {
                result[i].Size = this.ladderSizes[i].Size;
            }
            return result;
        }

        /// <summary>
        /// Returns an empty collection when the channel has no alignment result or it failed;
        /// otherwise each stored From/To pair is copied into a new TimeMapping.
        /// </summary>
        private Collection<TimeMapping> CopyAlignmentMappingsFromSample(DCSample ladderSample)
        {
            var result = new Collection<TimeMapping>();
            var collDARAlignment = ladderSample.DAResultStructures.DARAlignment;
            if (!collDARAlignment.Exists(this.ladderChannel))
                return result;
            var darAlignment = collDARAlignment.Item(this.ladderChannel);
            if (!darAlignment.Succeeded || darAlignment.AlignmentMappings == null)
                return result;

            foreach (AlignmentMapping alignmentmapping in darAlignment.AlignmentMappings)
            {
                result.Add(new TimeMapping { From = alignmentmapping.From, To = alignmentmapping.To });
            }
            return result;
        }

        /// <summary>
        /// Pairs the i-th peak of Peaks with the i-th peak of the reference ladder, mapping the
        /// first peak's time onto the second. For example, a peak at 21.0 with a reference peak at
        /// 20.5 gives From 21.0, To 20.5. With the measured origin both lists come from the
        /// reference ladder.
        /// </summary>
        private Collection<TimeMapping> GenerateAlignmentMappings()
        {
            //there is only a method to get the actual aligned peaks, which is actually an settings analysis
            var targetPeaks = this.CopyPeaksFromSample(this.referenceLadder);   //get the actual peaks
            if (targetPeaks.Count != this.Peaks.Count)      //this is a good indicator if there is a default ladder at all
                throw new InvalidOperationException("targetPeaks.Count != this.Peaks.Count");

            var result = new Collection<TimeMapping>();     //generate alignment mappings
            for (int i = 0; i < this.Peaks.Count; i++)
            {
                result.Add(new TimeMapping { From = this.Peaks[i].Time, To = targetPeaks[i].Time });
            }
            return result;
        }
        /// <summary>
        /// Finds the closest ladders around the sample, returns them in two variables and their distance (in number of samples) in the distanceLadders variable. If there are less than two ladders on a chip, there is not even an integration result in the sample. (e.g. 6ft_rank4_3ng_plaslmo_cr_2011-10-01-15-38-57); 
        ///  - if there is only one ladder on a chip, the result is neither produced, nor displayed! therefore is not produced for the analysis
        ///  - two possible situations for two ladders: the left and right closest ladders are the same - this means that the sample is one of the ladders; the left and right closest ladders differ; in this situation the alignment mappings and the ladders are interpolated
        /// </summary>
        private void GetSurroundingLadders(out DCSample leftClosestLadder, out DCSample rightClosestLadder, out uint distanceBetweenLeftAndRightLadder, out uint distanceBetweenLeftLadderAndActiveSample)
        {
            // A ladder sample is its own neighbour on both sides; zero distances give fraction 0,
            // so interpolation returns its own peaks and mappings.
            if (this.activeSample.Category == DCEnum.SampleCategoryConstant.SampleCategory_Ladder)
            {
                leftClosestLadder = this.activeSample;
                rightClosestLadder = this.activeSample;
                distanceBetweenLeftAndRightLadder = 0;
                distanceBetweenLeftLadderAndActiveSample = 0;
                return;
            }
            // Index sentinels start at -1 and Count, so a side without a ladder keeps the
            // reference ladder and its sentinel, and the sentinel then enters the distance
            // arithmetic below.
            leftClosestLadder = this.referenceLadder;
            int leftClosestLadderIndex = -1;
            rightClosestLadder = this.referenceLadder;
            int rightClosestLadderIndex = this.samples.Count;
            int foundLadderCount = 0;
            foreach (DCSample sample in this.samples)
            {
                // Only ladders whose acquisition has finished are considered, and only these count
                // toward foundLadderCount.
                if (sample.DataStatus.FinishedDataAcq && sample.Category == DCEnum.SampleCategoryConstant.SampleCategory_Ladder)
                {
                    if (sample.Index < this.activeSample.Index && sample.Index > leftClosestLadderIndex)
                    {
                        leftClosestLadder = sample;
                        leftClosestLadderIndex = sample.Index;
                    }
                    else if (sample.Index > this.activeSample.Index && sample.Index < rightClosestLadderIndex)
                    {
                        rightClosestLadder = sample;
                        rightClosestLadderIndex = sample.Index;
                    }
                    foundLadderCount++;
                }
            }
            // Throws when more than one finished ladder exists yet both sides resolve to the same
            // sample object.
            if (foundLadderCount > 1 && rightClosestLadder == leftClosestLadder)
                throw new AnalysisException(Flag.ExpectedSurroundingLaddersNotFound);

            // Example: left ladder at 2, right at 6, active sample at 3 gives a spacing of 4 and a
            // distance of 1. Either value going negative raises a distinct flag.
            var distanceBetweenLadders = rightClosestLadderIndex - leftClosestLadderIndex;
            if (distanceBetweenLadders < 0)
                throw new AnalysisException(Flag.SurroundingLaddersIndexMismatch1);
            distanceBetweenLeftAndRightLadder = (uint)distanceBetweenLadders;

            var distanceToActiveSample = this.activeSample.Index - leftClosestLadderIndex;
            if (distanceToActiveSample < 0)
                throw new AnalysisException(Flag.SurroundingLaddersIndexMismatch2);
            distanceBetweenLeftLadderAndActiveSample = (uint)distanceToActiveSample;
        }
    }
}
