// Stand-in for the native RNA integrity network (RNAIntegrityNET), whose model and weights are absent. It computes
// the RIN and the anomaly scores from the areas of the regions that the ten region bounds mark (pre, lower marker,
// 5S, fast, 16S/18S, inter, 23S/28S, precursor, post), each the processed signal above the baseline niveau summed
// over the region times the step. With T the RNA area (5S to post region):
// - RIN = 1 + 9 * (0.5 * min(ribosomal / 0.5 T, 1) + 0.25 * min(ratio / 2, 1) + 0.25 * (1 - min(fast / 0.5 T, 1))),
//   ribosomal = 18S + 28S area, ratio = 28S / 18S area, fast = fast + 5S area; NaN when T is not positive;
// - anomaly scores: 5S, fast, inter, precursor, post and pre region area / T; ribosomal ratio = 28S / 18S area;
//   unseen = share of T outside the 5S, fast, 18S, inter and 28S regions; baseline = difference of the mean raw
//   signal in the pre and post regions relative to the highest processed point above the niveau.
// Compiled into the analysis assembly (src/Analysis/Analysis.csproj).
using System;

namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    public class RNAIntegrityNET : IDisposable
    {
        private readonly float[] areas = new float[9];
        private float total, baselineScore;

        public void setSignals(float[] raw, float[] processed, float[] regionBounds, float stepX, float startX, float baselineNiveau)
        {
            Array.Clear(areas, 0, areas.Length);
            float max = 0;
            for (int i = 0; i < processed.Length; i++)
            {
                float above = processed[i] - baselineNiveau;
                max = Math.Max(max, above);
                int region = Array.FindLastIndex(regionBounds, bound => bound <= startX + i * stepX);
                if (region >= 0 && region < areas.Length && above > 0)
                    areas[region] += above * stepX;
            }
            total = 0;
            for (int r = 2; r < areas.Length; r++)
                total += areas[r];
            float pre = MeanBetween(raw, regionBounds[0], regionBounds[1], stepX, startX);
            float post = MeanBetween(raw, regionBounds[8], regionBounds[9], stepX, startX);
            baselineScore = max > 0 ? Math.Abs(pre - post) / max : 0;
        }

        private static float MeanBetween(float[] values, float from, float to, float stepX, float startX)
        {
            double sum = 0;
            int n = 0;
            for (int i = 0; i < values.Length; i++)
            {
                float x = startX + i * stepX;
                if (x >= from && x <= to)
                {
                    sum += values[i];
                    n++;
                }
            }
            return n > 0 ? (float)(sum / n) : 0;
        }

        private float Share(float area)
        {
            return total > 0 ? area / total : 0;
        }

        private float Pre { get { return areas[0]; } }
        private float Region5S { get { return areas[2]; } }
        private float Fast { get { return areas[3]; } }
        private float Region18S { get { return areas[4]; } }
        private float Inter { get { return areas[5]; } }
        private float Region28S { get { return areas[6]; } }
        private float Precursor { get { return areas[7]; } }
        private float Post { get { return areas[8]; } }

        public float getRIN()
        {
            if (total <= 0)
                return float.NaN;
            float ratio = Region18S > 0 ? Region28S / Region18S : 0;
            float score = 0.5f * Math.Min(Share(Region18S + Region28S) / 0.5f, 1f)
                        + 0.25f * Math.Min(ratio / 2f, 1f)
                        + 0.25f * (1f - Math.Min(Share(Fast + Region5S) / 0.5f, 1f));
            return 1f + 9f * score;
        }

        public float getAnomaly5S() { return Share(Region5S); }

        public float getAnomalyBaseline() { return baselineScore; }

        public float getAnomalyFast() { return Share(Fast); }

        public float getAnomalyInter() { return Share(Inter); }

        public float getAnomalyPost() { return Share(Post); }

        public float getAnomalyPrecursor() { return Share(Precursor); }

        public float getAnomalyPre() { return Share(Pre); }

        public float getAnomalyRibosomalRatio() { return Region18S > 0 ? Region28S / Region18S : 0; }

        public float getAnomalyUnseen() { return 1f - Share(Region5S + Fast + Region18S + Inter + Region28S); }

        public void Dispose()
        {
        }
    }
}
