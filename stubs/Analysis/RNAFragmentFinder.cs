// Stand-in for the native RNA fragment finder (RNAFragmentFinder), whose algorithm is absent. It finds, for one
// fragment selection window at a time, the fragment among the peaks it was given:
// - the expected peak time is A * lowerMarkerTime + B * previousFragmentPeakTime + C (IPeakSelectionSettings);
// - the window is [expected + LowerBound, expected + UpperBound];
// - of the peaks whose time lies in the window, the one with the highest height weighted by
//   exp(-(time - expected)^2 / (2 Sigma^2)) is the fragment (plain height when Sigma <= 0);
// - its start and end are those of the peak, or, when peak bounds were set, of the bound peak nearest to it;
// - with none in the window the fragment is not found and spans the window around the expected time.
// correctPeakFragment moves a found fragment's peak time to the highest signal point between its start and end.
// Compiled into the analysis assembly (src/Analysis/Analysis.csproj).
using System;
using BplDataContainer;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    public class RNAFragmentFinder : IDisposable
    {
        private float[] times = new float[0], heights = new float[0], starts = new float[0], ends = new float[0];
        private float[] boundTimes, boundStarts, boundEnds;
        private float[] signal = new float[0];
        private float stepX, startX;

        public void Clear()
        {
            times = heights = starts = ends = new float[0];
            boundTimes = boundStarts = boundEnds = null;
            signal = new float[0];
        }

        public void Dispose()
        {
            Clear();
        }

        public void setPeaks(float[] migrationTimes, float[] peakHeights, float[] startTimes, float[] endTimes)
        {
            times = migrationTimes;
            heights = peakHeights;
            starts = startTimes;
            ends = endTimes;
        }

        public void setPeakBounds(float[] migrationTimes, float[] peakHeights, float[] startTimes, float[] endTimes)
        {
            boundTimes = migrationTimes;
            boundStarts = startTimes;
            boundEnds = endTimes;
        }

        public void setSignal(float[] values, float step, float start)
        {
            signal = values;
            stepX = step;
            startX = start;
        }

        public void getPeakFragment(IPeakSelectionSettings settings, float lowerMarkerTime, float previousPeakTime, bool usePeakBounds, IRNAFragment fragment)
        {
            float expected = settings.A * lowerMarkerTime + settings.B * previousPeakTime + settings.C;
            float low = expected + settings.LowerBound, high = expected + settings.UpperBound;
            int best = -1;
            double bestScore = double.MinValue;
            for (int i = 0; i < times.Length; i++)
            {
                if (times[i] < low || times[i] > high)
                    continue;
                double d = times[i] - expected;
                double score = settings.Sigma > 0 ? heights[i] * Math.Exp(-d * d / (2.0 * settings.Sigma * settings.Sigma)) : heights[i];
                if (score > bestScore)
                {
                    bestScore = score;
                    best = i;
                }
            }

            fragment.estTime = expected;
            fragment.color = settings.Color;
            fragment.name = settings.Name;
            fragment.found = best >= 0;
            if (best < 0)
            {
                fragment.peakTime = expected;
                fragment.startTime = low;
                fragment.endTime = high;
                fragment.height = 0;
                return;
            }

            fragment.peakTime = times[best];
            fragment.height = heights[best];
            fragment.startTime = starts[best];
            fragment.endTime = ends[best];
            if (usePeakBounds && boundTimes != null && boundTimes.Length > 0)
            {
                int nearest = 0;
                for (int i = 1; i < boundTimes.Length; i++)
                {
                    if (Math.Abs(boundTimes[i] - times[best]) < Math.Abs(boundTimes[nearest] - times[best]))
                        nearest = i;
                }
                fragment.startTime = boundStarts[nearest];
                fragment.endTime = boundEnds[nearest];
            }
        }

        public void correctPeakFragment(IRNAFragment fragment)
        {
            if (!fragment.found || signal.Length == 0 || stepX <= 0)
                return;
            int first = Math.Max(0, (int)Math.Ceiling((fragment.startTime - startX) / stepX));
            int last = Math.Min(signal.Length - 1, (int)Math.Floor((fragment.endTime - startX) / stepX));
            for (int i = first; i <= last; i++)
            {
                if (i == first || signal[i] > fragment.height)
                {
                    fragment.height = signal[i];
                    fragment.peakTime = startX + i * stepX;
                }
            }
        }
    }
}
