using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using System;

namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// Baseline can carry info about a baseline and has methods to calculate and manipulate baselines.
    /// </summary>
    public class Baseline
    {
        private float[] values;
        
        /// <summary>
        /// Initializes a new baseline. baselineNodes defines the baseline anchor points, startIndex and endIndex the Signal range.
        /// In contrast to the other versions of this constructor the range from startIndex to endIndex must be within the bounds of the Signal.
        /// </summary>
        public Baseline(SignalPointCollection signal, SignalPointCollection baselineNodes, int startIndex, int endIndex)
        {
            this.StartIndex = startIndex;
            this.EndIndex = endIndex;
            
            values = CreateBaseline(signal, baselineNodes, startIndex, endIndex);
        }

        /// <summary>
        /// initializes the baseline with a signal and baseline information. will throw range error if baseline information is defined outside the lower and upper bounds of the Signal.
        /// </summary>
        public Baseline(SignalPointCollection signal, SignalPointCollection baselineNodes)
        {
            if (signal == null) throw new ArgumentNullException("signal");

            // StartIndex keeps its default of 0, so the baseline spans the whole signal.
            EndIndex = signal.Count - 1;

            values = CreateBaseline(signal, baselineNodes, StartIndex, EndIndex);
        }

        /// <summary>
        /// Initializes a baseline to flat across the entire range of the signal defined.
        /// </summary>
        public Baseline(SignalPointCollection signal)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            EndIndex = signal.Count - 1;
            // Two zero-height nodes at the ends give an all-zero baseline over the full range.
            var basePts = new SignalPointCollection { new SignalPoint(signal[StartIndex].AlignedX, signal[StartIndex].UnalignedX, 0), new SignalPoint(signal[EndIndex].AlignedX, signal[EndIndex].UnalignedX, 0) }; 
            values = CreateBaseline(signal, basePts, StartIndex, EndIndex);
        }

        /// <summary>
        /// Baseline from setpoints into results.
        /// </summary>
        public Baseline(SignalPointCollection signal, DAMBaseline baselineSetpoints, DARBaseline baselineResults)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            if (baselineSetpoints == null) throw new ArgumentNullException("baselineSetpoints");
            if (baselineResults == null) throw new ArgumentNullException("baselineResults");

            // The setpoint times are snapped to the nearest signal indices, so the range always
            // lands on existing points.
            StartIndex = signal.FindNearestIndex(baselineSetpoints.StartTime);
            EndIndex = signal.FindNearestIndex(baselineSetpoints.EndTime);
            Niveau = baselineResults.BaselineNiveau;

            var nodes = new SignalPointCollection { new SignalPoint(signal[StartIndex]) { Y = baselineResults.BaselineStartNiveau }, new SignalPoint(signal[EndIndex]) { Y = baselineResults.BaselineEndNiveau } };
            values = CreateBaseline(signal, nodes, StartIndex, EndIndex);
        }

        /// <summary>
        /// First index of the range that has valid baseline values.
        /// </summary>
        public int StartIndex { get; private set; }

        /// <summary>
        /// Last index of the range that has valid baseline values.
        /// </summary>
        public int EndIndex { get; private set; }

        /// <summary>
        /// Baseline niveau (average level of baseline).
        /// </summary>
        public float Niveau { get; private set; }

        /// <summary>
        /// Returns array of y values follwing the baseline exactly.
        /// </summary>
        public float[] GetValues() { return (float[])values.Clone(); }

        /// <summary>
        /// Creates baseline by calulating starting pom startIndex the baseline running through baselineNodes at the accordingly x-position.
        /// </summary>
        /// <param name="signal">The signal for which to calculate the baseline</param>
        /// <param name="baselineNodes">The nodes defining the baseline</param>
        /// <param name="startIndex">The index in signal where to start to define the baseline</param>
        /// <param name="endIndex">The index in signal where to end to define the baseline</param>
        public static float[] CreateBaseline(SignalPointCollection signal, SignalPointCollection baselineNodes, int startIndex, int endIndex)
        {
            if (baselineNodes == null) throw new ArgumentNullException("baselineNodes");
            if (baselineNodes.Count < 2) throw new AnalysisException("At least 2 baseline nodes are required to calculate baseline");
            if (signal == null) throw new ArgumentNullException("signal");

            // Sorts the caller's collection in place, so its order changes after the call.
            baselineNodes.Sort();

            // Sized to the whole signal; points outside startIndex..endIndex or outside every node
            // span stay 0.
            float[] values = new float[signal.Count];

            for (int i=0; i < baselineNodes.Count-1; i++)
            {
                SignalPoint n0 = baselineNodes[i];
                SignalPoint n1 = baselineNodes[i + 1];

                // Slope per segment; two nodes with the same X divide by zero.
                float m = (n1.Y - n0.Y) / (n1.X(signal.UseAligned) - n0.X(signal.UseAligned));

                for (int j = startIndex; j <= endIndex; j++)
                {
                    // A point lying exactly on a shared node falls in both segments; the later
                    // segment writes it last, with the same value.
                    if (signal[j].X(signal.UseAligned) >= baselineNodes[i].X(signal.UseAligned) && signal[j].X(signal.UseAligned) <= baselineNodes[i + 1].X(signal.UseAligned))
                    {
                        values[j] = n0.Y + m*(signal[j].X(signal.UseAligned) - n0.X(signal.UseAligned));
                    }
                }
            }

            return values;
        }

        /// <summary>
        /// Does a moving window average to flatten the baseline
        /// </summary>
        public void DoAveraging(SignalPointCollection signal, int windowWidth, bool flat)
        {
            if (signal == null) throw new ArgumentNullException("signal");
            if (windowWidth < 2) throw new ArgumentOutOfRangeException("windowWidth", "Window width must be >= 2");

            // Both ends are recalculated from a moving average around StartIndex and EndIndex;
            // flat makes the end reuse the start level, giving a level baseline.
            float startY = signal.AverageAt(StartIndex, windowWidth);
            float endY = flat ? startY : signal.AverageAt(EndIndex, windowWidth);
            var nodes = new SignalPointCollection { new SignalPoint(signal[StartIndex]) { Y = startY }, new SignalPoint(signal[EndIndex]) { Y = endY } };

            values = CreateBaseline(signal, nodes, StartIndex, EndIndex);
            // Niveau is the signal mean over the range, not the mean of the new baseline values.
            Niveau = signal.Average(StartIndex, EndIndex);
        }
    }
}
