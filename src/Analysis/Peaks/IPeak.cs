using System;
using PeakType = Agilent.Bioanalyzer.DataContainer.PeakType;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// A peak of a signal; peaks order by their (retention) time.
    /// </summary>
    public interface IPeak : IComparable, IComparable<IPeak> {
        float Area { get; }
        float EndTime { get; set; }
        float Height { get; }
        PeakType PeakType { get; }
        float StartTime { get; set; }
        float Time { get; set; }
        float Width { get; set; }
        bool IsLowerMarker { get; }
        bool IsUpperMarker { get; }
        bool IsType(PeakType type);
    }

    /// <summary>
    /// A peak whose size is known.
    /// </summary>
    public interface ISizeablePeak : IPeak {
        float Size { get; set; }
    }
}
