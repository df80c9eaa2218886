/*
 * Detects fragments from peaks and a signal. Subclasses supply the three-argument Detect; the
 * two-argument overload passes one peak collection for both roles.
 */
using Agilent.Bioanalyzer.Analysis.Peaks;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    public abstract class Detector
    {
        public abstract FragmentCollection Detect<TPeak, TPeakBound>(PeakCollection<TPeak> peaks, PeakCollection<TPeakBound> refinedPeakBounds, Signal signal)
            where TPeak : class, IPeak
            where TPeakBound : class, IPeak;

        public FragmentCollection Detect<T>(PeakCollection<T> peaks, Signal signal)
            where T:class, IPeak
        {
            // The same collection serves as both the peaks and the refined peak bounds.
            return Detect(peaks, peaks, signal);
        }
    }
}
