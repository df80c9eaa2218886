using Agilent.Bioanalyzer.Analysis.Types;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// This class represents an analysis task of calculating peaks from a given signal.
    /// </summary>
    public abstract class Integrator {
        /// <summary>
        /// Tries to integrate a peak list from the given signal.
        /// </summary>
        /// <param name="signal">The input signal to integrate peaks from.</param>
        /// <param name="useRawTime">If TRUE, signal's raw time value is used for integration; if FALSE, processed time value is used.</param>
        /// <param name="peaks">Output - List of peaks which have been extracted from signal.</param>
        public abstract void Integrate<T>(Signal signal, bool useRawTime, out PeakCollection<T> peaks) where T : class, IPeak;
    }
}
