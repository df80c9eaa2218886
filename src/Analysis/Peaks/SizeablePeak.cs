/*
 * Holds a peak that has already been sized as a plain value object: type, height and area are
 * fixed at construction, while times, width and size stay settable after it is built.
 */
using System;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// A peak representation containing all data needed to define a peak that has already been sized.
    /// </summary>
    public sealed class SizeablePeak : Peak, ISizeablePeak {
        private readonly Single area;
        private readonly Single height;
        private readonly PeakType peakType;

        /// <summary>
        /// The endTime argument comes before startTime, and both are Single, so swapping them at a
        /// call site still compiles.
        /// </summary>
        public SizeablePeak(PeakType peakType, Single width, Single time, Single height, Single area, Single endTime, Single startTime, Single size) {
            this.peakType = peakType;
            Width = width;
            Time = time;
            this.height = height;
            this.area = area;
            EndTime = endTime;
            StartTime = startTime;
            Size = size;
        }

        public override Single Area {
            get { return area; }
        }

        public override Single EndTime { get; set; }

        public override Single Height {
            get { return height; }
        }

        public override PeakType PeakType {
            get { return peakType; }
        }

        public Single Size { get; set; }

        public override Single StartTime { get; set; }

        public override Single Time { get; set; }

        public override Single Width { get; set; }

        /// <summary>
        /// AnyPeak matches every peak; otherwise any shared flag bit between the two types is
        /// enough, so a combined mask matches a peak carrying either flag.
        /// </summary>
        public override bool IsType(PeakType type) {
            return type == PeakType.AnyPeak || ((peakType & type) > 0);
        }
    }
}
