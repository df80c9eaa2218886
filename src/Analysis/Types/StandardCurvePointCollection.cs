using System;
using System.Collections;
using System.Collections.Generic;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    /// <summary>
    /// The points of a standard curve, ascending by time.
    /// </summary>
    public class StandardCurvePointCollection : List<StandardCurvePoint>
    {
        public StandardCurvePointCollection()
        {
        }

        /// <summary>
        /// The curve of sized ladder peaks.
        /// </summary>
        public StandardCurvePointCollection(IEnumerable<ISizeablePeak> peaks)
        {
            foreach (var peak in peaks)
                Add(new StandardCurvePoint(peak.Time, peak.Size, peak.Area));
            Sort((a, b) => a.Time.CompareTo(b.Time));
        }

        /// <summary>
        /// The curve stored in a data container's standard curve result (its ladder peaks).
        /// </summary>
        public StandardCurvePointCollection(IEnumerable ladderPeaks)
        {
            foreach (LadderPeak peak in ladderPeaks)
                Add(new StandardCurvePoint(peak.MigrationTime, peak.FragmentSize, peak.Area));
            Sort((a, b) => a.Time.CompareTo(b.Time));
        }

        /// <summary>
        /// The size at an aligned time, by the local Southern fit of <see cref="Analysis.Size"/>. That fit does
        /// not change when all mobilities are scaled by one factor, so the separation length is taken as 1.
        /// </summary>
        /// <exception cref="AnalysisException">The curve cannot size this time.</exception>
        public float Size(float alignedTime)
        {
            try
            {
                return new Size(this, 1f).Calculate(alignedTime);
            }
            catch (ArgumentException e)
            {
                throw new AnalysisException(e.Message, e);
            }
        }
    }
}
