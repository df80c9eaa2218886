/*
 * Checks single analysis rules on the RNA chip data file: each test changes one setpoint or
 * sample, then reads one sample's results, flags and errors. The sizing test builds a Size
 * directly from a hand-made curve and opens no file. Most tests pass a change to
 * ChipData.Analysed, so the assay opens the file with analysis off, applies the lambda to the
 * first chip and analyses once. The one-ladder-peak test instead edits a temporary copy of the
 * file text, and the assay analyses that copy when it opens it.
 */
using System;
using System.Linq;
using Agilent.Bioanalyzer.Analysis;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Sample = Agilent.Bioanalyzer.DataContainer.Sample;
using Xunit;
using static Analysis.Tests.ChipData;

namespace Analysis.Tests
{
    /// <summary>
    /// The rules the steps rest on: sizing, the piecewise alignment, the noise windows and the flags.
    /// </summary>
    public class RuleTests
    {
        [Fact]
        public void SizingAnchorsAtZeroBelowTheCurveAndFitsThreePointsWithinIt()
        {
            var curve = new StandardCurvePointCollection
            {
                new StandardCurvePoint(20, 25, 0), new StandardCurvePoint(30, 200, 0), new StandardCurvePoint(35, 500, 0),
                new StandardCurvePoint(40, 1000, 0), new StandardCurvePoint(45, 2000, 0),
            };
            var size = new Size(curve, 15);
            // Below the first marker at time 20, the size runs linearly from zero: 25 × 10 / 20 =
            // 12.5.
            Assert.Equal(12.5, size.Calculate(10), 3);
            foreach (StandardCurvePoint point in curve)
                Assert.Equal(point.Size, size.Calculate(point.Time), 1);
            // 37.5 lies between the markers at 35 and 40, so its size must lie between 500 and
            // 1000. Time 47 is past the last marker at 45, so its size must exceed 2000.
            Assert.InRange(size.Calculate(37.5f), 500, 1000);
            Assert.True(size.Calculate(47) > 2000);

            // Three markers: between the last two, two lie before and one after.
            var three = new Size(new StandardCurvePointCollection
            {
                new StandardCurvePoint(20, 25, 0), new StandardCurvePoint(30, 200, 0), new StandardCurvePoint(35, 500, 0),
            }, 15);
            Assert.InRange(three.Calculate(32.5f), 200, 500);
            // Two markers: sized linearly through both, also past the last.
            var two = new Size(new StandardCurvePointCollection { new StandardCurvePoint(20, 25, 0), new StandardCurvePoint(30, 200, 0) }, 15);
            // The line through (20, 25) and (30, 200) rises 17.5 per time unit. Time 25 gives 25 +
            // 5 × 17.5 = 112.5, and time 35 continues the same line past the last marker: 200 + 5
            // × 17.5 = 287.5.
            Assert.Equal(112.5, two.Calculate(25), 3);
            Assert.Equal(287.5, two.Calculate(35), 3);
        }

        /// <summary>
        /// Sample 3 becomes a second ladder whose time axis is stretched more and more after the lower marker
        /// (t -> t + 0.0015 (t - 22)^2). Piecewise alignment maps its ladder peaks onto the reference ladder's,
        /// unless a section's scale deviates more than the setpoint allows: then it warns (4603) and keeps the
        /// global alignment.
        /// </summary>
        [Theory]
        [InlineData(10f, true)]
        [InlineData(2f, false)]
        public void PiecewiseAlignmentMapsLadderPeaksOntoTheReferenceWithinTheDeviationLimit(float maxDeviation, bool aligned)
        {
            const double k = 0.0015;
            DataFile file = Analysed(chip =>
            {
                chip.AssayInfo().PiecewiseAlignment = true;
                chip.Setpoints().DAMAlignment[Ch].MaxAbsoluteSectionScaleDeviation = maxDeviation;
                Sample ladder = chip.Files.First().Sample(0), target = chip.Files.First().Sample(3);
                float[] y = ladder.Signal().RawSignal;
                float step = ladder.Signal().XStep;
                target.Signal().RawSignal = Enumerable.Range(0, y.Length).Select(i =>
                {
                    // This inverts s = t + k (t − 22)², so output time s shows the ladder's signal
                    // from time t. A ladder peak at 42 has u = 20 and is moved by 0.0015 × 400 =
                    // 0.6, so it appears at 42.6.
                    double t = i * step <= 22 ? i * step : 22 + (Math.Sqrt(1 + 4 * k * (i * step - 22)) - 1) / (2 * k);
                    // j is clamped to Length − 2 so that y[j + 1] stays in range; f is the
                    // fraction between the two samples used for linear interpolation.
                    int j = Math.Min((int)(t / step), y.Length - 2);
                    double f = t / step - j;
                    return (float)(y[j] * (1 - f) + y[j + 1] * f);
                }).ToArray();
                // Only as a measured ladder does sample 3 get its own ladder peaks to align
                // against sample 0's.
                target.Category = SampleCategoryConstant.SampleCategory_Ladder;
                target.LadderOrigin = LadderOriginConstant.ladderOrigin_MeasuredLadder_IfAvailable;
            });

            float[] reference = file.Peaks(0).Select(p => p.AlignedMigrationTime).ToArray();
            float[] stretched = file.Peaks(3).Select(p => p.AlignedMigrationTime).ToArray();
            Assert.Equal(7, stretched.Length);
            // A successful alignment gives one mapping per ladder peak, seven here; a fallback
            // gives none.
            Assert.Equal(aligned, file.Results(3).DARAlignment[Ch].Succeeded);
            Assert.Equal(aligned ? 7 : 0, file.Results(3).DARAlignment[Ch].AlignmentMappings.Count);
            // Index 0 is skipped. Every later peak must land within 0.02 of the reference exactly
            // when alignment succeeds.
            for (int i = 1; i < 7; i++)
                Assert.Equal(aligned, Math.Abs(stretched[i] - reference[i]) < 0.02);
            Assert.Equal(!aligned, file.Sample(3).Errors.Any(e => e.Code == 4603 && e.Severity == SeverityConstant.Severity_Warning));
            if (aligned)
            {
                // The processed signal is re-interpolated: its last ladder peak moves back to the reference's place.
                float[] processed = file.Sample(3).Signal().ProcessedSignal;
                float[] raw = file.Sample(0).Signal().RawSignal;
                // This finds the index of the highest point among samples 1400 to 1549. The test
                // expects the last ladder peak there and requires it within three samples of
                // sample 0's raw peak.
                Func<float[], int> top = s => Enumerable.Range(1400, 150).OrderByDescending(i => s[i]).First();
                Assert.InRange(top(processed) - top(raw), -3, 3);
            }
        }

        /// <summary>
        /// With one ladder size there is one mapping and so no section: piecewise alignment warns (4603) and falls
        /// back, as for a section that deviates too much.
        /// </summary>
        [Fact]
        public void PiecewiseAlignmentWithOneLadderPeakWarnsAndFallsBack()
        {
            string text = System.IO.File.ReadAllText(DataFilePath).Replace("PiecewiseAlignment=\"false\"", "PiecewiseAlignment=\"true\"");
            int start = text.IndexOf("<LadderPeakDefinition Key=\"2\"", StringComparison.Ordinal);
            // This cuts from the definition with Key 2 up to the closing tag, so only the
            // definitions before it remain.
            text = text.Remove(start, text.IndexOf("</LadderPeaks>", StringComparison.Ordinal) - start);
            string copy = System.IO.Path.Combine(System.IO.Path.GetTempPath(), "Analysis.Tests.OneLadderPeak.xad");
            System.IO.File.WriteAllText(copy, text);
            try
            {
                DataFile file = Open(copy, null).Chipset.Chips.First().Files.First();
                Assert.Contains(file.Sample(0).Errors, e => e.Code == 4603 && e.Severity == SeverityConstant.Severity_Warning);
            }
            finally
            {
                System.IO.File.Delete(copy);
            }
        }

        [Fact]
        public void NoiseWindowsStartAtTheSignalWhenTheAnalysisRangeStartsAtZero()
        {
            DataFile file = Analysed(chip => chip.Setpoints().DAMCommon[Ch].MinAnalysisRange = 0);
            DARNoiseCalculation noise = file.Results(1).DARNoiseCalculation[Ch];
            Assert.True(noise.Succeeded);
            // The window must start at or after zero and span at least 40 time units.
            Assert.InRange(noise.StartTime, 0, noise.EndTime - 40);
        }

        [Theory]
        [InlineData(2000, 0.1f)]
        [InlineData(40, 0f)]
        public void NoiseIsNotCalculatedWhenNoWindowFitsOrAllAreTooSteep(int windowSize, float maximumSlope)
        {
            // A window of 2000 is meant to fit nowhere. A maximum slope of 0 makes every window
            // too steep. Both cases must leave the setpoint and the result unsucceeded.
            DataFile file = Analysed(chip =>
            {
                chip.Setpoints().DAMNoiseCalculation[Ch].WindowSize = windowSize;
                chip.Setpoints().DAMNoiseCalculation[Ch].MaximumSlope = maximumSlope;
            });
            Assert.False(file.Sample(1).DASampleSetpoints.DAMNoiseCalculation[Ch].Succeeded);
            Assert.False(file.Results(1).DARNoiseCalculation.ItemEnsure(Ch).Succeeded);
        }

        [Fact]
        public void PeakPercentOfTotalSwitchedOffLeavesEveryShareAtZero()
        {
            // With the step off, every peak's share stays at its initial 0, and the setpoint
            // records that the step did not succeed.
            DataFile file = Analysed(chip => chip.Setpoints().DAMPeakPercentOfTotal[Ch].Apply = false);
            Assert.All(file.Peaks(2), peak => Assert.Equal(0, peak.PercentTotal));
            Assert.False(file.Sample(2).DASampleSetpoints.DAMPeakPercentOfTotal[Ch].Succeeded);
        }

        [Theory]
        [InlineData(1)]
        [InlineData(9)]
        public void AReferenceLadderKeyThatNamesNoLadderFlagsEverySample(int ladderKey)
        {
            // Keys 1 and 9 are used here as keys that name no ladder, so the 4103 error is
            // expected on every sample, not only on sample 1.
            DataFile file = Analysed(chip => chip.AssayInfo().LadderKey = ladderKey);
            foreach (Sample sample in file.Samples)
                Assert.Contains(sample.Errors, e => e.Code == 4103 && e.Description.EndsWith("Reference ladder sample is not a ladder"));
        }

        /// <summary>
        /// A total concentration below the prerequisite is a critical anomaly: error 4501 and no RIN. A signal in the
        /// post region above its (manually lowered) threshold is a warning only, and the RIN stays.
        /// </summary>
        [Theory]
        [InlineData(1e6f, 0.5f, SeverityConstant.Severity_Error, "Total RNA concentration too low.", "N/A   (B.05.12)")]
        [InlineData(25f, 0f, SeverityConstant.Severity_Warning, "Unexpected signal in post region.", "   (B.05.12, Anomaly Threshold(s) manually adapted)")]
        public void RINAnomaliesAreFlaggedByTheirSeverity(float prerequisite, float postThreshold, SeverityConstant severity, string text, string resultEnd)
        {
            // The RIN thresholds sit under the global channel, not Ch. A prerequisite of 1e6 is
            // above any concentration, so the first case fails the prerequisite. A post-region
            // threshold of 0 lets any post-region signal exceed it, so the second case raises the
            // warning.
            DataFile file = Analysed(chip =>
            {
                DAMRIN thresholds = chip.Setpoints().DAMRIN[ChannelIdConstant.reGlobal];
                thresholds.ThresholdPrerequisiteConcentration = prerequisite;
                thresholds.ThresholdAnomalyPostRegion = postThreshold;
            });
            DARRIN rin = file.Results(1).DARRIN[ChannelIdConstant.reGlobal];
            Assert.Contains(file.Sample(1).Errors, e => e.Code == 4501 && e.Severity == severity && e.Description == text);
            // RIN > 1 stands for a RIN being given: the critical error withholds it, while the
            // warning keeps it.
            Assert.Equal(severity == SeverityConstant.Severity_Warning, rin.RIN > 1);
            Assert.Equal(severity == SeverityConstant.Severity_Warning, rin.FoundAnomalyPostRegion);
            Assert.EndsWith(resultEnd, rin.ResultString);
        }
    }
}
