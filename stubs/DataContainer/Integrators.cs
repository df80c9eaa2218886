// Stand-in for the peak integrator libraries (Interop.dadatac: the data and peak classes;
// Interop.daitgr12mgrc: the integrator and its parameters) and for BplDataContainer (the fragment record
// of the fragment finder). The integrator finds peaks by slope: the signal is smoothed, a peak starts
// where the slope stays above the initial slope, has its apex where the slope turns negative and ends
// where the descent flattens (or at the valley before the next rise). Each peak's baseline is the straight
// line from its start to its end; area (trapezoid above that line), height and width at half height are
// measured against it; peaks below the area reject are dropped. Timed events switch the integration off
// (code 6) and on (code -6) or set a new slope threshold (code 12) from their time on.
using System;
using System.Collections.Generic;
using System.Linq;

namespace Interop.dadatac
{
    public class DAPeak
    {
        public double Area { get; set; }
        public double Height { get; set; }
        public double StartTime { get; set; }
        public double EndTime { get; set; }
        public double RetentionTime { get; set; }
        public double Width { get; set; }
        public double Baseline { get; set; }
        public int PeakType { get; set; }
    }

    /// <summary>The found peaks, 1-based.</summary>
    public class DAPeaks
    {
        private readonly List<DAPeak> peaks;

        internal DAPeaks(List<DAPeak> peaks)
        {
            this.peaks = peaks;
        }

        public int Count()
        {
            return peaks.Count;
        }

        public DAPeak Item(int index)
        {
            return peaks[index - 1];
        }
    }

    /// <summary>A signal as explicit x and y values.</summary>
    public class DA2DDataClass
    {
        internal double[] X = new double[0];
        internal double[] Y = new double[0];

        public void CreateExplicitData(ref double[] x, ref double[] y)
        {
            if (x.Length != y.Length) throw new ArgumentException("x and y differ in length");
            X = (double[])x.Clone();
            Y = (double[])y.Clone();
        }
    }
}

namespace Interop.daitgr12mgrc
{
    using Interop.dadatac;

    public class DAPeakParam
    {
        public double AreaReject { get; set; }
        /// <summary>Slope (signal units per x unit) above which a peak starts.</summary>
        public double InitialSlope { get; set; }
    }

    public class DADetectorParam
    {
        public double DataRate { get; set; }
        public double XAxisScale { get; set; }
    }

    public class DA12ToneParamClass
    {
        internal readonly List<Tuple<double, double, int>> Events = new List<Tuple<double, double, int>>();

        public DA12ToneParamClass()
        {
            PeakParam = new DAPeakParam { AreaReject = 0, InitialSlope = 1 };
            DetectorParam = new DADetectorParam { DataRate = 1, XAxisScale = 1 };
        }

        public DAPeakParam PeakParam { get; private set; }
        public DADetectorParam DetectorParam { get; private set; }

        /// <summary>Code 6 stops and -6 starts the integration at the time; 12 sets the slope threshold to value.</summary>
        public void AddTimedEvent(float value, float time, int code)
        {
            Events.Add(Tuple.Create((double)time, (double)value, code));
        }
    }

    public class DA12ToneIntegratorClass
    {
        private const int SmoothHalfWidth = 2;

        public DAPeaks Integrate(DA2DDataClass data, DA12ToneParamClass param)
        {
            double scale = param.DetectorParam.XAxisScale == 0 ? 1 : param.DetectorParam.XAxisScale;
            double[] x = data.X.Select(v => v * scale).ToArray();
            double[] y = Smooth(data.Y);
            int n = x.Length;
            var peaks = new List<DAPeak>();
            if (n < 2 * SmoothHalfWidth + 3) return new DAPeaks(peaks);

            var slope = new double[n];
            for (int i = 0; i < n; i++)
            {
                int a = Math.Max(0, i - SmoothHalfWidth), b = Math.Min(n - 1, i + SmoothHalfWidth);
                slope[i] = x[b] == x[a] ? 0 : (y[b] - y[a]) / (x[b] - x[a]);
            }

            var events = param.Events.OrderBy(e => e.Item1).ToList();
            bool on = true;
            double threshold = param.PeakParam.InitialSlope;
            int next = 0;
            int start = -1, apex = -1;
            bool descending = false, steep = false;
            for (int i = 0; i < n; i++)
            {
                while (next < events.Count && events[next].Item1 <= data.X[i])
                {
                    var e = events[next++];
                    if (e.Item3 == 6) on = false;
                    else if (e.Item3 == -6) on = true;
                    else if (e.Item3 == 12) threshold = e.Item2;
                }
                if (start < 0)
                {
                    // Baseline: a peak starts where two consecutive slopes exceed the threshold.
                    if (on && i + 1 < n && slope[i] > threshold && slope[i + 1] > threshold)
                    {
                        start = i;
                        apex = i;
                        descending = steep = false;
                    }
                    continue;
                }
                // Rising until the slope turns negative, then falling; the peak ends where a steep
                // descent flattens, where the signal is back near the start, or at a new rise.
                if (!descending && y[i] > y[apex]) apex = i;
                if (!descending && slope[i] < 0) descending = true;
                if (descending && slope[i] < -threshold) steep = true;
                bool rises = descending && slope[i] > threshold && i + 1 < n && slope[i + 1] > threshold;
                bool flat = descending && slope[i] > -threshold && slope[i] <= threshold
                    && (steep || y[i] - y[start] <= 0.05 * (y[apex] - y[start]));
                if (rises || flat || !on || i == n - 1)
                {
                    int end = rises ? ValleyBefore(y, apex, i) : i;
                    AddPeak(peaks, data.X, data.Y, start, apex, end, param.PeakParam.AreaReject);
                    start = rises ? end : -1;
                    apex = end;
                    descending = steep = false;
                }
            }
            return new DAPeaks(peaks);
        }

        private static int ValleyBefore(double[] y, int from, int to)
        {
            int valley = from;
            for (int i = from; i <= to; i++) if (y[i] < y[valley]) valley = i;
            return valley;
        }

        private static double[] Smooth(double[] y)
        {
            var s = new double[y.Length];
            for (int i = 0; i < y.Length; i++)
            {
                int a = Math.Max(0, i - SmoothHalfWidth), b = Math.Min(y.Length - 1, i + SmoothHalfWidth);
                double sum = 0;
                for (int j = a; j <= b; j++) sum += y[j];
                s[i] = sum / (b - a + 1);
            }
            return s;
        }

        private static void AddPeak(List<DAPeak> peaks, double[] x, double[] y, int start, int apex, int end, double areaReject)
        {
            if (end <= start) return;
            Func<int, double> baseline = i => y[start] + (y[end] - y[start]) * (x[i] - x[start]) / (x[end] - x[start]);
            double area = 0;
            for (int i = start; i < end; i++)
                area += (x[i + 1] - x[i]) * ((y[i] - baseline(i)) + (y[i + 1] - baseline(i + 1))) / 2;
            int top = start;
            for (int i = start; i <= end; i++) if (y[i] - baseline(i) > y[top] - baseline(top)) top = i;
            double height = y[top] - baseline(top);
            if (area < areaReject || height <= 0) return;

            // Apex time refined by a parabola through the top three points.
            double time = x[top];
            if (top > start && top < end)
            {
                double y0 = y[top - 1] - baseline(top - 1), y1 = height, y2 = y[top + 1] - baseline(top + 1);
                double d = y0 - 2 * y1 + y2;
                if (d < 0) time += 0.5 * (y0 - y2) / d * (x[top + 1] - x[top]);
            }
            double half = height / 2;
            int l = top, r = top;
            while (l > start && y[l] - baseline(l) > half) l--;
            while (r < end && y[r] - baseline(r) > half) r++;
            double left = Cross(x, y, baseline, l, l + 1, half), right = Cross(x, y, baseline, r - 1, r, half);
            peaks.Add(new DAPeak
            {
                Area = area,
                Height = height,
                StartTime = x[start],
                EndTime = x[end],
                RetentionTime = time,
                Width = right - left,
                Baseline = baseline(top),
            });
        }

        private static double Cross(double[] x, double[] y, Func<int, double> baseline, int a, int b, double level)
        {
            double ya = y[a] - baseline(a), yb = y[b] - baseline(b);
            return yb == ya ? x[a] : x[a] + (level - ya) * (x[b] - x[a]) / (yb - ya);
        }
    }
}

namespace BplDataContainer
{
    /// <summary>A fragment found in a selection window.</summary>
    public class RNAFragment
    {
        public float startTime;
        public float endTime;
        public float peakTime;
        public float height;
        public float estTime;
        public bool found;
        public int color;
        public int number;
        public string name;
    }
}
