using System;
using Agilent.Bioanalyzer.DataContainer;
using Interop.dadatac;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// Represents a peak in DA - a wrapper for DADataClass.DAPeak class.
    /// </summary>
    public class DAPeak : Peak {
        /// <summary>
        /// Only the reference is kept, so the setters below write straight into the native peak,
        /// and every other holder of it sees the change.
        /// </summary>
        private readonly Interop.dadatac.DAPeak peak;

        /// <summary>
        /// Creates a new DAPeak instance from an existing dadatac.DAPeak instance.
        /// </summary>
        /// <param name="peak">DAPeak object which will be imported in the use in .NET.</param>
        public DAPeak(Interop.dadatac.DAPeak peak) {
            this.peak = peak;
        }
   
        /// <summary>
        /// Area of the peak, calculated by integration.
        /// </summary>
        public override float Area {
            // Native values are narrowed to Single on every read, so any precision beyond float is
            // lost.
            get { return (Single)peak.Area;  }
        }

        /// <summary>
        /// End time of the peak (baseline end time).
        /// </summary>
        public override float EndTime {
            get { return (Single)peak.EndTime; }
            set { peak.EndTime = value;  }
        }

        /// <summary>
        /// Height of the peak from baseline to summit.
        /// </summary>
        public override float Height {
            get { return (Single)peak.Height;  }
        }

        /// <summary>
        /// Specification of peak type in an int. value.
        /// </summary>
        public override PeakType PeakType {
            get { return (PeakType)peak.PeakType; }
        }

        /// <summary>
        /// Start time of the peak (baseline start time).
        /// </summary>
        public override float StartTime {
            get { return (Single)peak.StartTime; }
            set { peak.StartTime = value;  }
        }

        /// <summary>
        /// Retention time of the summit of the peak.
        /// </summary>
        public override float Time {
            get { return (Single)peak.RetentionTime; }
            set { peak.RetentionTime = value; }
        }

        /// <summary>
        /// Peak width at baseline.
        /// </summary>
        public override float Width {
            get { return (Single)peak.Width;  }
            set { peak.Width = value; }
        }

        /// <summary>
        /// For checking, if the peak is of the specified type or types, comparing the PeakType property with the provided parameter.
        /// </summary>
        /// <param name="type">Peak type(s) to be looked for.</param>
        /// <returns>TRUE if this peak matches the provided type, otherwise FALSE.</returns>
        public override bool IsType(PeakType type) {
            // PeakType is treated as bit flags. AnyPeak matches every peak; otherwise one shared
            // bit is enough, so several types ORed together match a peak of any of them.
            return type == PeakType.AnyPeak || ((PeakType & type) > 0);
        }
    }
}
