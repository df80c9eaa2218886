/*
 * Estimates the baseline noise of a sample's processed signal and stores it as a channel result.
 * The analysis range is mapped to point indices. A fixed-size window then slides across that
 * range. Windows that contain three equal consecutive values, or whose linear trend is steeper
 * than the allowed slope, are skipped. Each remaining window is detrended, and the residual spread
 * is scaled by the sigma multiplier. The smallest value and its window are written out, together
 * with the matching confidence level.
 */
using System;
using Agilent.Bioanalyzer.Analysis.Mathematical;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Agilent.Bioanalyzer.LoggingTrace;
using Sample = Agilent.Bioanalyzer.Analysis.Types.Sample;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using System.Runtime.InteropServices;

    /// <summary>
    /// Noise calculation transformation.
    /// </summary>
    [ComVisible(true)]
    [Guid("5A354001-B6DA-490e-ABBA-7991886DE4A3")]
    [ProgId("VDT_CalculateNoiseNET")]
    public sealed class VDT_CalculateNoiseNET : BaseTransformation, ITransformDisp
    {
        // parameters for the analysis.
        private double confidenceMultiplier = 4;
        /// <summary>
        /// These field values are defaults only; GetAnalysisParameters overwrites all four from the
        /// setpoints before each calculation.
        /// </summary>
        private double maxSlope = 0.1;
        private int winSize = 40;
        private int winStep = 5;

        /// <summary>
        /// Основная часть преобразования сигнала
        /// </summary>
        protected override void TransformSample()
        {
            DAMNoiseCalculation damNoiseCalculation =
                    ActiveSample.SampleSetpoints.DAMNoiseCalculation.ItemEnsure(SetpointChannel);
            
            // A setpoint already marked succeeded means this channel is done, so the stored result
            // is kept untouched.
            if (damNoiseCalculation.Succeeded)
            {
                return;
            }
            // The previous noise result of this channel is marked failed before the cancel and
            // Apply checks, so an aborted run leaves none.
            ActiveSample.ResultStructures.DARNoiseCalculation.ItemEnsure(ResultChannel).Succeeded = false;
            if (!IsAnalysisRunning) return;
            if (!damNoiseCalculation.Apply) return;

            // Parameters must be loaded before DoCalculateNoise, which reads the fields for window
            // size, step, slope limit and multiplier.
            GetAnalysisParameters(damNoiseCalculation); // get data from DataContainer related to analysis

            // Put to the new structure
            damNoiseCalculation.Succeeded = DoCalculateNoise(ActiveSample);
        }

        /// <summary>
        /// Check whether it's an artifical peak
        /// </summary>
        /// <param name="values">input data to check</param>
        /// <returns>True or False</returns>
        private static bool IsArtificialSignal(double[] values)
        {
            for (int i = 2; i < values.Length; i++)
            {
                // Three consecutive identical samples are treated as a flat, non-measured stretch;
                // a window shorter than three points is never flagged.
                if (values[i - 2] == values[i - 1]
                    && values[i - 1] == values[i])
                {
                    return true;
                }
            }

            return false;
        }

        /// <summary>
        /// Calculation of fit line coefficients
        /// </summary>
        /// <param name="values">input data</param>
        /// <param name="a">line offset</param>
        /// <param name="b">line slope</param>
        private static void LinearFit(double[] values, out double a, out double b)
        {
            // x is the point index, so the returned offset is the line's value at index 0 and the
            // slope is in signal units per point. Example: values 1,2,3 give xmean 1, ymean 2,
            // sum1 2, sum2 2, so b is 1 and a is 1.
            double xmean = (values.Length - 1) / 2.0;
            double ymean = 0;
            Array.ForEach(values, value => ymean += value);
            ymean /= values.Length;
            double sum1 = 0;
            double sum2 = 0;

            for (int point = 0; point < values.Length; ++point)
            {
                double x = point - xmean;
                double y = values[point] - ymean;
                sum1 += x * y;
                sum2 += x * x;
            }

            b = sum1 / sum2;
            a = ymean - b * xmean;
        }

        /// <summary>
        /// Calculation of reliability
        /// </summary>
        /// <returns>The confidence level for confidenceMultiplier</returns>
        private double ConfidenceLevel()
        {
            // erf(k/√2) is the probability that a normal value lies within k sigma of its mean; k
            // of 4 gives about 0.99994.
            return Functions.ErrorFunction(confidenceMultiplier / Math.Sqrt(2));
        }

        private bool DoCalculateNoise(Sample sample)
        {
            SignalPointCollection signal = sample.Signal.ProcessedSignal;
            float stepX = sample.Signal.StepX;

            // Calculate points
            int maxPoint = Convert.ToInt32((sample.MaxAnalysisRange / stepX - 1));
            int minPoint = Convert.ToInt32((sample.MinAnalysisRange / stepX - 1));

            // Check analysis range
            if (maxPoint > signal.Count - 1 || maxPoint - minPoint >= signal.Count)
            {
                minPoint = 0;
                maxPoint = signal.Count - 1;
            }

            if (minPoint < 0)
            {
                minPoint = 0;
            }

            // Calculate noise
            double noise;
            int leftPoint, rightPoint;

            if (!DoCalculateNoise(minPoint, maxPoint, signal.YValues(), out noise, out leftPoint, out rightPoint))
            {
                return false;
            }

            DARNoiseCalculation darNoiseCalculation =
                sample.ResultStructures.DARNoiseCalculation.ItemEnsure(ResultChannel);
            darNoiseCalculation.Noise = (float)noise;
            // These are window point indices, not times. EndTime is one past the last point of the
            // window.
            darNoiseCalculation.StartTime = leftPoint;
            darNoiseCalculation.EndTime = rightPoint;
            darNoiseCalculation.Interval = (float)ConfidenceLevel();
            darNoiseCalculation.Succeeded = true;

            return true;
        }

        /// <summary>
        /// Calculates the noise.
        /// </summary>
        private bool DoCalculateNoise(int startPoint, int endPoint, float[] signalValues, out double noise, out int leftIdx, out int rightIdx)
        {
            noise = double.PositiveInfinity;
            leftIdx = 0;
            rightIdx = 0;
            // analysis parameters sanity check
            if (endPoint - startPoint < winSize) return false;

            // Calculate
            for (int windowStart = startPoint; windowStart <= endPoint - winSize; windowStart += winStep)
            {
                var values = new double[winSize];
                Array.Copy(signalValues, windowStart, values, 0, winSize);

                if (IsArtificialSignal(values)) continue;
                double offset;
                double slope;
                LinearFit(values, out offset, out slope);
                // Windows that are sloped more than the limit are taken to contain signal features
                // rather than baseline, so they are excluded.
                if (Math.Abs(slope) > maxSlope) continue;
                for (int i = 0; i < values.Length; i++)
                {
                    // Subtracting the fitted line leaves only the residuals, so a gentle baseline
                    // drift does not inflate the noise.
                    values[i] = values[i] - (offset + slope * i);
                }

                double sum = 0;
                Array.ForEach(values, value => sum += value * value);
                // The residual standard deviation uses n−1 and is then scaled. Example: a sum of
                // 0.39 over 40 points gives √(0.01) = 0.1, and with multiplier 4 that is 0.4.
                double noiseLocal = confidenceMultiplier * Math.Sqrt(sum / (values.Length - 1));

                // The strict comparison keeps the earliest window when two windows tie.
                if (noiseLocal < noise)
                {
                    noise = noiseLocal;
                    leftIdx = windowStart;
                    rightIdx = leftIdx + winSize;
                }
            }
            // True only if at least one window passed both filters.
            return noise < double.PositiveInfinity;
        }

        /// <summary>
        /// Get analysis parameters from analysis parameters structure
        /// </summary>
        /// <param name="damNoiseCalculation">структура с параметрами анализа расчета шума</param>
        private void GetAnalysisParameters(DAMNoiseCalculation damNoiseCalculation)
        {
            winSize = damNoiseCalculation.WindowSize;
            winStep = damNoiseCalculation.WindowStep;
            maxSlope = damNoiseCalculation.MaximumSlope;
            confidenceMultiplier = damNoiseCalculation.SigmaMultiplier;
        }
    }
}
