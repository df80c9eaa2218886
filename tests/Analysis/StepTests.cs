/*
 * Checks each step of the assay's analysis by reading the results stored in the analysed chip data
 * file and recomputing them from that file's own signals, peaks and ladder. Each test gets its
 * file from Analysed or Open, sometimes with an action that sets assay info or setpoints on the
 * chip. Results are read per sample index, most of them on channel Ch; RIN results sit on the
 * global channel. The Close helpers compare floats with a relative tolerance. UserPeaks removes
 * the computed lower marker, so that area shares and concentrations are checked over sample peaks
 * alone.
 */
using System;
using System.Linq;
using Agilent.Bioanalyzer.Analysis.Transformations;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Interop.AgtAssayManagement;
using Xunit;
using static Analysis.Tests.ChipData;

namespace Analysis.Tests
{
    /// <summary>
    /// One test per analysis step of the RNA assay, each run by the assay's analysis on the shipped chip data file
    /// (sample 0: the ladder; 1: intact RNA; 2: partly degraded; 3: degraded).
    /// </summary>
    public class StepTests
    {
        /// <summary>
        /// Passes when the gap is within 1e-4 of the expected value's size, or within 1e-4
        /// absolutely when that size is below 1: expected 5000 allows 0.5, expected 0.2 allows
        /// 0.0001. The failure message shows both values.
        /// </summary>
        private static void Close(double expected, double actual)
        {
            Assert.True(Math.Abs(expected - actual) <= 1e-4 * Math.Max(1, Math.Abs(expected)), expected + " != " + actual);
        }

        /// <summary>
        /// Counts are compared first because Zip stops at the shorter sequence, so an extra or
        /// missing element would otherwise go unnoticed; the pairs are then compared in order with
        /// the scalar Close.
        /// </summary>
        private static void Close(System.Collections.Generic.IEnumerable<float> expected, System.Collections.Generic.IEnumerable<float> actual)
        {
            Assert.Equal(expected.Count(), actual.Count());
            foreach (var pair in expected.Zip(actual, Tuple.Create))
                Close(pair.Item1, pair.Item2);
        }

        /// <summary>
        /// Drops each peak whose type has the CalculatedLowerMarker bit set, whatever other bits it
        /// carries, and keeps the rest in their order.
        /// </summary>
        private static PeakMolecular[] UserPeaks(DataFile file, int index)
        {
            return file.Peaks(index).Where(p => (p.PeakType & PeakType.CalculatedLowerMarker) == 0).ToArray();
        }

        /// <summary>
        /// The PC channel must hold the sample signal's raw data as its processed signal, with the
        /// PC id and the same XStep. The sample's own processed signal must still equal its raw one
        /// after the whole analysis, so no later step of this assay may rewrite it.
        /// </summary>
        [Fact]
        public void CopyRaw2ProcessedCopiesChannel1IntoItselfAndTheChannelPC()
        {
            DataFile file = Analysed();
            foreach (Sample sample in file.Samples)
            {
                SignalData pc = sample.DASignals.DetectorChannels[ChannelIdConstant.ChannelPC].SignalData;
                Assert.Equal(sample.Signal().RawSignal, pc.ProcessedSignal);
                Assert.Equal(sample.Signal().RawSignal, sample.Signal().ProcessedSignal);
                Assert.Equal(ChannelIdConstant.ChannelPC, pc.ChannelId);
                Assert.Equal(sample.Signal().XStep, pc.XStep);
            }
        }

        [Fact]
        public void CalculateNoiseTakesTheQuietestDetrendedWindow()
        {
            DataFile file = Analysed();
            DARNoiseCalculation noise = file.Results(1).DARNoiseCalculation[Ch];
            float[] y = file.Sample(1).Signal().ProcessedSignal;
            // StartTime and EndTime are used directly as point indexes into the processed signal;
            // the window runs from start up to end, with end excluded.
            int start = (int)noise.StartTime, end = (int)noise.EndTime;
            double[] w = y.Skip(start).Take(end - start).Select(v => (double)v).ToArray();
            // Centres the point index, so for the 40-point window xm is 19.5 and the slope below
            // is the ordinary least-squares slope of value over index.
            double xm = (w.Length - 1) / 2.0, ym = w.Average();
            double slope = w.Select((v, i) => (i - xm) * (v - ym)).Sum() / w.Select((v, i) => (i - xm) * (i - xm)).Sum();
            // Standard deviation of the residuals around that line, divided by n − 1 (39 for 40
            // points); the stored noise must be four times this value.
            double sd = Math.Sqrt(w.Select((v, i) => Math.Pow(v - ym - slope * (i - xm), 2)).Sum() / (w.Length - 1));

            Assert.True(noise.Succeeded);
            Assert.Equal(40, end - start);
            // The window must lie inside 19 to 68 after each is divided by 0.03: start at least 19
            // / 0.03 − 1, about 632.3, and end at most about 2266.7. The fragment test checks 19
            // and 68 again as the first and last region endpoints.
            Assert.True(start >= 19 / 0.03 - 1 && end <= 68 / 0.03);
            Assert.Equal(4 * sd, noise.Noise, 4);
            Assert.Equal(0.99994, noise.Interval, 4);
        }

        [Fact]
        public void StandardAlignmentPutsEachLowerMarkerOnTheLaddersLowerMarker()
        {
            DataFile file = Analysed();
            // The ladder's first peak gives the target that the first peak of samples 1 to 3 must
            // reach, to three decimals.
            float ladderMarker = file.Peaks(0)[0].AlignedMigrationTime;
            foreach (int i in new[] { 1, 2, 3 })
            {
                PeakMolecular marker = file.Peaks(i)[0];
                SignalData signal = file.Sample(i).Signal();
                Assert.Equal(ladderMarker, marker.AlignedMigrationTime, 3);
                // Aligned time is the linear map bias + time × scale, so one step of XStep becomes
                // XStep × scale on the aligned axis; with scale 1.02, a step of 0.05 becomes
                // 0.051.
                Assert.Equal(signal.AlignmentBias + marker.MigrationTime * signal.AlignmentScale, marker.AlignedMigrationTime, 3);
                Assert.Equal(signal.XStep * signal.AlignmentScale, signal.XStepAligned, 5);
                Assert.True(file.Sample(i).DASampleSetpoints.DAMAlignment[Ch].Succeeded);
            }
        }

        [Fact]
        public void GlobalAlignmentPutsEachLowerMarkerOnTheVirtualMarkerTime()
        {
            // With global alignment on, every sample, the ladder included, must have its first
            // peak at the virtual lower marker time instead of at the ladder's marker.
            DataFile file = Analysed(chip =>
            {
                chip.AssayInfo().GlobalAlignment = true;
                chip.AssayInfo().VirtualLowerMarkerTime = 21f;
            });
            foreach (Sample sample in file.Samples)
                Assert.Equal(21f, file.Peaks(sample.Index)[0].AlignedMigrationTime, 3);
        }

        [Fact]
        public void StandardCurveHoldsTheLadderPeaksAndTheLogLinearFit()
        {
            DataFile file = Analysed();
            // The curve must list the seven ladder sizes in ascending order, and its migration
            // times must match the ladder peaks' aligned times one for one, so the ladder must
            // yield exactly seven peaks.
            LadderPeak[] curve = file.Results(0).DARStandardCurve[Ch].LadderPeaks.ToArray();
            PeakMolecular[] ladder = file.Peaks(0);
            Assert.Equal(new float[] { 25, 200, 500, 1000, 2000, 4000, 6000 }, curve.Select(p => p.FragmentSize));
            Close(ladder.Select(p => p.AlignedMigrationTime), curve.Select(p => p.MigrationTime));

            // A least-squares line of ln(size) over mobility (separation length / time): residuals sum to 0, are
            // uncorrelated with mobility, and their mean square is the stored error.
            DARSizing fit = file.Results(0).DARSizing[Ch];
            double[] x = curve.Select(p => 15.0 / p.MigrationTime).ToArray();
            // Residual of each curve point: ln(size) − intercept − slope × mobility.
            double[] r = curve.Select((p, i) => Math.Log(p.FragmentSize) - fit.Intercept - fit.Slope * x[i]).ToArray();
            Assert.True(fit.Succeeded);
            // Larger fragments migrate later, so their mobility is smaller while ln(size) grows,
            // which makes the slope negative.
            Assert.True(fit.Slope < 0);
            Assert.Equal(0, r.Sum(), 3);
            Assert.Equal(0, r.Select((v, i) => v * x[i]).Sum(), 3);
            // The mean divides by the point count, seven here, and not by n − 2.
            Assert.Equal(r.Sum(v => v * v) / r.Length, fit.MeanSquareError, 4);
        }

        [Fact]
        public void SizingSizesLadderPeaksToTheirSizesAndSamplePeaksBetweenTheirLadderNeighbours()
        {
            DataFile file = Analysed();
            PeakMolecular[] ladder = file.Peaks(0);
            // Each ladder peak's size must round to its nominal size.
            Assert.Equal(new[] { 25, 200, 500, 1000, 2000, 4000, 6000 }, ladder.Select(p => (int)Math.Round(p.FragmentSize)));
            foreach (PeakMolecular peak in UserPeaks(file, 1))
            {
                // Last and First throw when no ladder peak exists on that side, so every user peak
                // of sample 1 must migrate at or after the first ladder peak and before the last
                // one; its size must then lie in the closed range of its two neighbours.
                PeakMolecular below = ladder.Last(p => p.AlignedMigrationTime <= peak.AlignedMigrationTime);
                PeakMolecular above = ladder.First(p => p.AlignedMigrationTime > peak.AlignedMigrationTime);
                Assert.InRange(peak.FragmentSize, below.FragmentSize, above.FragmentSize);
            }
            Assert.True(file.Results(1).DARSizing[Ch].Succeeded);
        }

        [Fact]
        public void LadderBasedConcentrationScalesPeakAreasByTheLadder()
        {
            DataFile file = Analysed();
            float ladderArea = file.Results(0).DARIntegrator[Ch].TotalArea;
            foreach (PeakMolecular peak in UserPeaks(file, 2))
                Assert.Equal(peak.Area * 150 / ladderArea, peak.Concentration, 3);
            Assert.True(file.Sample(2).DASampleSetpoints.DAMConcentration[Ch].Succeeded);
        }

        [Fact]
        public void PeakPercentOfTotalSharesTheUserPeaksAreaRoundedToOneDecimal()
        {
            DataFile file = Analysed();
            // Shares cover only sample 2's user peaks. They are rounded to one decimal yet must
            // sum to exactly 100, so the rounding remainder lands on some peaks, and each share
            // may stray from its exact value by 0.05 per peak. Three equal peaks of 33.333 round
            // to 99.9 in all, so one becomes 33.4: that is 0.067 off, within the 0.15 allowed.
            PeakMolecular[] peaks = UserPeaks(file, 2);
            float total = peaks.Sum(p => p.Area);
            foreach (PeakMolecular peak in peaks)
            {
                Assert.Equal(Math.Round(peak.PercentTotal, 1), peak.PercentTotal, 4);
                Assert.InRange(peak.PercentTotal - peak.Area * 100 / total, -0.05 * peaks.Length, 0.05 * peaks.Length);
            }
            Assert.Equal(100, peaks.Sum(p => p.PercentTotal), 3);
            // The lower marker, first in the file's peak list, gets a share of 0.
            Assert.Equal(0, file.Peaks(2)[0].PercentTotal);
        }

        [Fact]
        public void MolecularWeightResolutionComparesEachPeakWithTheNext()
        {
            DataFile file = Analysed();
            // This list keeps the lower marker, so every neighbouring pair from the marker up is
            // compared. Size resolution is the migration-time gap divided by the size gap times
            // the sum of both widths (area / height), scaled by 1.2533141. Molecular weight
            // resolution is 80 divided by that resolution and by the pair's mean size.
            PeakMolecular[] peaks = file.Peaks(1);
            for (int i = 0; i < peaks.Length - 1; i++)
            {
                PeakMolecular a = peaks[i], b = peaks[i + 1];
                float sizeResolution = 1.2533141f * (b.MigrationTime - a.MigrationTime)
                    / (Math.Abs(b.FragmentSize - a.FragmentSize) * (a.Area / a.Height + b.Area / b.Height));
                Close(sizeResolution, a.SizeResolution);
                Close(100 * 0.8f / sizeResolution / ((a.FragmentSize + b.FragmentSize) / 2), a.MolecularWeightResolution);
            }
            // The last peak has no next peak and keeps 0.
            Assert.Equal(0, peaks.Last().MolecularWeightResolution);
        }

        [Fact]
        public void NoiseFlaggingFlagsEachPeakBelowTheSignalToNoiseThreshold()
        {
            DataFile file = Analysed();
            foreach (Sample sample in file.Samples)
            {
                // For every sample the errors of code 4301 with error severity must be, in peak
                // order, exactly one per peak whose signal-to-noise ratio is below 20, numbered
                // from 1, and no others.
                var expected = file.Peaks(sample.Index).Where(p => p.SignalToNoiseRatio < 20)
                    .Select(p => "Signal-to-noise of peak " + (p.PeakId + 1) + " too low");
                var flagged = sample.Errors.Where(e => e.Code == 4301 && e.Severity == SeverityConstant.Severity_Error)
                    .Select(e => e.Description);
                Assert.Equal(expected, flagged);
            }
            // Sample 2 must carry at least one error of any code.
            Assert.NotEmpty(file.Sample(2).Errors);
        }

        [Fact]
        public void FragmentFindsTheRegionsAndWritesAreasRegionsAndConcentration()
        {
            DataFile file = Analysed();
            DARFragment result = file.Results(1).DARFragment[Ch];
            Fragment[] fragments = result.Fragments.ToArray();
            PeakMolecular[] peaks = file.Peaks(1);
            Assert.True(result.Succeeded);
            // Sample 1 must give exactly these four fragments, whose peak times match its four
            // peaks' aligned times.
            Assert.Equal(new[] { "Lower Marker", "5S", "18S", "28S" }, fragments.Select(f => f.Name));
            Close(peaks.Select(p => p.AlignedMigrationTime), fragments.Select(f => f.FragmentPeakTime));
            float total = file.Results(1).DARIntegrator[Ch].TotalArea;
            foreach (Fragment f in fragments)
            {
                Assert.True(f.Area > 0 && f.StartTime < f.FragmentPeakTime && f.FragmentPeakTime < f.EndTime);
                // Fragment shares divide by the integrator's total area, unlike the peaks'
                // PercentTotal, which divides by the user-peak sum.
                Assert.Equal(f.Area * 100 / total, f.PercentTotal, 3);
            }
            // The 28S window must start above the end size of the 18S window.
            Assert.True(fragments[3].StartSize > fragments[2].EndSize);

            float[] regions = result.RegionEndpoints;
            // Ten endpoints from 19 to 68; the OrderBy comparison requires ascending order but
            // allows equal neighbours.
            Assert.Equal(10, regions.Length);
            Assert.Equal(new[] { 19f, 68f }, new[] { regions[0], regions[9] });
            Assert.Equal(regions.OrderBy(v => v), regions);
            // A yeast or plant large subunit (25S) bounds the same region as 28S.
            DataFile yeast = Analysed(c => c.Setpoints().DAMFragment2[Ch].FragmentSelectionSetpoints.ItemAt(3).FragmentType = FragmentTypeConstant.Region25S);
            Assert.Equal(regions, yeast.Results(1).DARFragment[Ch].RegionEndpoints);
            // Total concentration uses the same scaling as the peaks: sample total area × 150 /
            // ladder total area, to two decimals.
            Assert.Equal(total * 150 / file.Results(0).DARIntegrator[Ch].TotalArea,
                file.Results(1).DARConcentration[Ch].TotalConcentration, 2);
        }

        [Fact]
        public void FragmentWithRibosomalWindowsMeasuresContaminationAndRatio()
        {
            // With windows 2 and 3 set to the 18S and 28S ribosomal types, contamination is their
            // summed area as a percent of the total integrated area, and the ratio is 28S over
            // 18S: areas 40 and 60 with a total of 200 give 50 and 1.5.
            Assay assay = Open(DataFilePath, c =>
            {
                var windows = c.Setpoints().DAMFragment2[Ch].FragmentSelectionSetpoints;
                windows.ItemAt(2).FragmentType = FragmentTypeConstant.frg_RRNA18;
                windows.ItemAt(3).FragmentType = FragmentTypeConstant.frg_RRNA28h;
            });
            Chip chip = assay.Chipset.Chips.First();
            DataFile file = chip.Files.First();
            DARFragment result = file.Results(1).DARFragment[Ch];
            float a18 = result.Fragments.ItemAt(2).Area, a28 = result.Fragments.ItemAt(3).Area;
            float total = file.Results(1).DARIntegrator[Ch].TotalArea;
            Assert.Equal((a18 + a28) * 100 / total, result.rRNAContamination, 3);
            Assert.Equal(a28 / a18, result.rRNARatio, 3);

            // A host that measures runs the step again while measuring: it reads the rRNA area and stores nothing.
            chip.AssayInfo().AnalysisOn = true;
            // Points the file results at sample 1 and channel Ch, the sample and channel that a18
            // and a28 came from.
            file.FileResults.SampleKey = 1;
            file.FileResults.ActiveSetpointChannel = Ch;
            file.FileResults.ActiveResultChannel = Ch;
            // Fragments are cleared first, so a count of 0 after the run shows that the measuring
            // run added none.
            result.Fragments.DeleteAll();
            var step = new VDT_FragmentNET();
            object chipset = assay.Chipset;
            DTAction action = DTAction.DTLoop;
            DTResult delivered = DTResult.DTDeliver;
            string error = "";
            // The call order is StartMeasure, DoTransform, EndMeasure, then GetMeasure. The
            // arguments go by reference with the chip set boxed as object, and error must come
            // back empty.
            step.StartMeasure();
            step.DoTransform(ref chipset, ref action, ref delivered, ref error);
            step.EndMeasure();
            Assert.Equal("", error);
            // The measure must equal the two ribosomal areas found by the analysis, a18 + a28.
            Assert.Equal(a18 + a28, step.GetMeasure(ref chipset), 3);
            Assert.Equal(0, result.Fragments.Count);
            Assert.True(result.Succeeded);
        }

        [Fact]
        public void RINFollowsTheIntegrityOfTheSamples()
        {
            DataFile file = Analysed();
            // RIN must fall as integrity falls: above 7 for the intact sample, strictly
            // decreasing, and at least 1 for the degraded one; the message lists all three values.
            float[] rin = new[] { 1, 2, 3 }.Select(i => file.Results(i).DARRIN[ChannelIdConstant.reGlobal].RIN).ToArray();
            Assert.True(rin[0] > 7 && rin[0] > rin[1] && rin[1] > rin[2] && rin[2] >= 1, string.Join(" ", rin));
            DARRIN result = file.Results(1).DARRIN[ChannelIdConstant.reGlobal];
            Assert.True(result.Succeeded);
            // The result string is the RIN rounded to one decimal in the invariant culture, three
            // spaces, then the fixed tag.
            Assert.Equal(Math.Round(result.RIN, 1).ToString(System.Globalization.CultureInfo.InvariantCulture) + "   (B.05.12)", result.ResultString);
        }

        /// <summary>
        /// Each pair names a NET step and an obsolete step. The file from AnalysedWithStep must
        /// match the default analysis in every sample's region endpoints, RIN string and peak
        /// sizes, and no sample error may begin with the obsolete name.
        /// </summary>
        [Theory]
        [InlineData("VDT_FragmentNET", "VDT_Fragment")]
        [InlineData("VDT_FragmentNET", "VDT_Fragment2")]
        [InlineData("VDT_RINNET", "VDT_RIN")]
        [InlineData("VDT_StandardCurveNET", "VDT_StandardCurve")]
        public void ObsoleteStepGivesTheResultsOfItsNetStep(string progId, string obsolete)
        {
            // One string per file: samples are joined by ';', a sample's three parts by '|', and
            // values by ','.
            Func<DataFile, string> results = file => string.Join(";", file.Samples.Select(s =>
                string.Join(",", s.DAResultStructures.DARFragment[Ch].RegionEndpoints) + "|" +
                s.DAResultStructures.DARRIN[ChannelIdConstant.reGlobal].ResultString + "|" +
                string.Join(",", file.Peaks(s.Index).Select(p => p.FragmentSize))));
            DataFile replaced = AnalysedWithStep(progId, obsolete);
            Assert.Equal(results(Analysed()), results(replaced));
            Assert.DoesNotContain(replaced.Samples.SelectMany(s => s.Errors), e => e.Description.StartsWith(obsolete));
        }
    }
}
