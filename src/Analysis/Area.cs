using System;
using Agilent.Bioanalyzer.Analysis.Types;

namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// Calculator for bounded area under curve. 
    /// </summary>
    public class Area
    {
        public bool IgnoreNegativeAreas { get; set; }
        public bool UseTimeCorrection { get; set; }
        public bool UseAligned { get; set; }
        
        /// <summary>
        /// Calculate area under curve by using Baseline, Xs and Ys.
        /// Approximates area under curve by a trapezoid for each two Xs and Ys.
        /// </summary>
        public float Calculate(SignalPointCollection signal, float[] baseline, int startIndex, int endIndex)
        {
            float area = 0;
            // Sums every slice in order; an empty or inverted range yields 0 from the single zero
            // slice.
            Array.ForEach(AreaSlices(signal, baseline, startIndex, endIndex), x => area += x);
            return area;
        }

        /// <summary>
        /// This function calculates a set of areas for each trapezoid used to approximate the area under an electropherogram
        /// </summary>
        /// <param name="signal">The Electropherogram</param>
        /// <param name="baseLine">The set of baseline values</param>
        /// <param name="startIndex">The array index to start from</param>
        /// <param name="endIndex">The array index to end from</param>
        /// <returns>This method will return an array of areas, one for each X axis increment in between the start and the end</returns>
        public float[] AreaSlices(SignalPointCollection signal, float[] baseline, int startIndex, int endIndex)
        {
            // An empty or inverted range returns a single zero slice, and this check runs before
            // the null checks, so null arguments pass silently when endIndex <= startIndex.
            if (endIndex <= startIndex) return new[]{0f};
            if (signal == null) throw new ArgumentNullException("signal");
            if (baseline == null) throw new ArgumentNullException("baseline");
            if (baseline.Length != signal.Count) throw new AnalysisException("Baseline and signal differ in size."); 
            // endIndex must leave room for i + 1 lookups only up to the last point; endIndex equal
            // to Count - 1 is the highest allowed value.
            if (endIndex <= 0 ||  endIndex >= signal.Count) throw new ArgumentOutOfRangeException("endIndex", endIndex, "End index is outside range");
            if (startIndex < 0 ||  startIndex >= signal.Count-1) throw new ArgumentOutOfRangeException("startIndex", startIndex, "Start index is outside range");

            // One slice per interval: indices 2 to 5 give three slices covering points 2-3, 3-4
            // and 4-5.
            float[] slices = new float[endIndex - startIndex];

            for (int i = startIndex; i < endIndex; i++)
            {
                float aX = signal[i].X(UseAligned);
                float aY = signal[i].Y - baseline[i];
                float bX = signal[i + 1].X(UseAligned);
                float bY = signal[i + 1].Y - baseline[i + 1];

                // Each trapezoid is split into two halves, one per end point, so each height can
                // be clipped or time corrected on its own before summing.
                float halfWidth = (bX - aX)/2F;

                float leftHalf = halfWidth*aY;
                // Clipping is per half, so an interval crossing the baseline keeps its positive
                // half and drops only the negative one.
                if (IgnoreNegativeAreas && leftHalf < 0)
                {
                    leftHalf = 0;
                }
                // Divides by the point's own X, so an X of zero gives infinity or NaN; the factor
                // 100 scales the result, e.g. half area 2 at X 40 becomes 5.
                if (UseTimeCorrection) leftHalf = 100*leftHalf / aX;

                float rightHalf = halfWidth*bY;
                if (IgnoreNegativeAreas && rightHalf < 0)
                {
                    rightHalf = 0;
                }
                if (UseTimeCorrection) rightHalf = 100*rightHalf / bX;

                slices[i - startIndex]= leftHalf + rightHalf;
            }
            return slices;
        }


        /// <summary>
        /// Returns the area under the curve between startIndex and endIndex with the baseline running through baselinePoints.
        /// </summary>       
        public float Calculate(SignalPointCollection signal, SignalPointCollection baselinePoints, int startIndex, int endIndex)
        {
            return Calculate(signal, Baseline.CreateBaseline(signal, baselinePoints, startIndex, endIndex), startIndex, endIndex);
        }


        /// <summary>
        /// Returns the area under the curve for the whole signal taking the baselinePoints into account.
        /// </summary>
        public float Calculate(SignalPointCollection signal, SignalPointCollection baselinePoints)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            // Covers the whole signal, so the last valid end index is Count - 1, never Count.
            return Calculate(signal, baselinePoints, 0, signal.Count - 1);
        }


        /// <summary>
        /// Returns the area under the curve for the whole signal taking the baselinePoints into account.
        /// </summary>
        public float Calculate(SignalPointCollection signal, float[] baseline)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            return Calculate(signal, baseline, 0, signal.Count-1);
        }

        /// <summary>
        /// Returns the area under the curve between startIndex and endIndex taking the baseline information given into account.
        /// </summary>
        public float Calculate(SignalPointCollection signal, Baseline baseline, int startIndex, int endIndex)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            if (baseline == null) throw new ArgumentNullException("baseline");
            return Calculate(signal, baseline.GetValues(), startIndex, endIndex);
        }


        /// <summary>
        /// Returns the area under the curve for the whole signal taking the baselinePoints into account.
        /// </summary>
        public float Calculate(SignalPointCollection signal, Baseline baseline)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            return Calculate(signal, baseline, 0, signal.Count - 1);
        }
    }
}
