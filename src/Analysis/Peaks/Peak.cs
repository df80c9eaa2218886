/*
 * Shared base for peak wrappers: derived classes supply times, area, height and the IsType test,
 * and this class builds the lower and upper marker checks and the ordering by Time on them.
 */
using System;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// Base of the peak wrappers: the marker tests and the ordering by time.
    /// </summary>
    public abstract class Peak : IPeak {
        public abstract float Area { get; }
        public abstract float EndTime { get; set; }
        public abstract float Height { get; }
        public abstract PeakType PeakType { get; }
        public abstract float StartTime { get; set; }
        public abstract float Time { get; set; }
        public abstract float Width { get; set; }
        public abstract bool IsType(PeakType type);

        public bool IsLowerMarker {
            // Both the manual and the calculated lower marker types are combined into one mask, so
            // what matches depends on how the derived IsType handles a combined value.
            get { return IsType(PeakType.ManualLowerMarker | PeakType.CalculatedLowerMarker); }
        }

        public bool IsUpperMarker {
            get { return IsType(PeakType.ManualUpperMarker | PeakType.CalculatedUpperMarker); }
        }

        public int CompareTo(IPeak other) {
            // A null peak counts as smaller, so nulls sort first; otherwise float.CompareTo orders
            // by Time, which places NaN before every number.
            return other == null ? 1 : Time.CompareTo(other.Time);
        }

        public int CompareTo(object obj) {
            // An object that is not an IPeak becomes null through as, so it compares as smaller
            // instead of throwing.
            return CompareTo(obj as IPeak);
        }
    }
}
