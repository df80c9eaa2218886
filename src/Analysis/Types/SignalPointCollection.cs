using System;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    /// <summary>
    /// The points of a signal, ordered by X. UseAligned chooses which X (aligned or raw) the searches,
    /// averages and X arrays use; it is aligned unless a caller switches it off.
    /// </summary>
    public class SignalPointCollection : List<SignalPoint>
    {
        public SignalPointCollection()
        {
            UseAligned = true;
        }

        public bool UseAligned { get; set; }

        /// <summary>
        /// Index of the point whose X lies nearest to x; -1 for an empty collection.
        /// </summary>
        public int FindNearestIndex(float x)
        {
            int nearest = -1;
            float distance = float.MaxValue;
            for (int i = 0; i < Count; i++)
            {
                float d = Math.Abs(this[i].X(UseAligned) - x);
                if (d < distance)
                {
                    distance = d;
                    nearest = i;
                }
            }
            return nearest;
        }

        public float[] YValues()
        {
            return ConvertAll(point => point.Y).ToArray();
        }

        public void XYValues(out double[] x, out double[] y)
        {
            x = new double[Count];
            y = new double[Count];
            for (int i = 0; i < Count; i++)
            {
                x[i] = this[i].X(UseAligned);
                y[i] = this[i].Y;
            }
        }

        /// <summary>
        /// Highest Y among the points with X inside [startTime, endTime]; float.MinValue when none lies there.
        /// </summary>
        public float MaxYValue(float startTime, float endTime)
        {
            float max = float.MinValue;
            foreach (var point in this)
            {
                float x = point.X(UseAligned);
                if (x >= startTime && x <= endTime && point.Y > max)
                    max = point.Y;
            }
            return max;
        }

        /// <summary>
        /// Mean Y of the windowWidth points centred on index, the window cut at the ends of the signal.
        /// </summary>
        public float AverageAt(int index, int windowWidth)
        {
            int start = index - windowWidth / 2;
            return Average(Math.Max(start, 0), Math.Min(start + windowWidth - 1, Count - 1));
        }

        /// <summary>
        /// Mean Y of the points startIdx..endIdx, both included.
        /// </summary>
        public float Average(int startIdx, int endIdx)
        {
            if (startIdx < 0 || endIdx >= Count || endIdx < startIdx)
                throw new ArgumentOutOfRangeException("endIdx");
            double sum = 0;
            for (int i = startIdx; i <= endIdx; i++)
                sum += this[i].Y;
            return (float)(sum / (endIdx - startIdx + 1));
        }

        /// <summary>
        /// Resamples the points, whose raw X need not be evenly spaced, onto a grid of raw X that starts at the
        /// first point and advances by step, interpolating aligned X and Y linearly in raw X. With keepCount the
        /// result has as many points as this collection (points past the last raw X keep the last value),
        /// otherwise the grid ends at the last raw X.
        /// </summary>
        public SignalPointCollection ResampleUnaligned(float step, bool keepCount)
        {
            if (step <= 0)
                throw new ArgumentOutOfRangeException("step");
            var result = new SignalPointCollection { UseAligned = UseAligned };
            if (Count == 0)
                return result;
            float start = this[0].UnalignedX;
            int count = keepCount ? Count : (int)Math.Floor((this[Count - 1].UnalignedX - start) / step) + 1;
            int j = 0;
            for (int k = 0; k < count; k++)
            {
                float x = start + k * step;
                while (j < Count - 2 && this[j + 1].UnalignedX < x)
                    j++;
                SignalPoint left = this[j];
                SignalPoint right = Count > 1 ? this[j + 1] : left;
                float span = right.UnalignedX - left.UnalignedX;
                float f = span > 0 ? Math.Min(Math.Max((x - left.UnalignedX) / span, 0f), 1f) : 0f;
                result.Add(new SignalPoint(left.AlignedX + f * (right.AlignedX - left.AlignedX), x, left.Y + f * (right.Y - left.Y)));
            }
            return result;
        }
    }
}
