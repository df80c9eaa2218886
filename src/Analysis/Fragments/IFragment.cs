using System;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Fragments
{
    /// <summary>
    /// A fragment of the analysis: a time window around a peak, with its raw and aligned bounds, area and type.
    /// </summary>
    public interface IFragment : IComparable, IComparable<IFragment>, IEquatable<IFragment>
    {
        float StartTime { get; set; }
        float EndTime { get; set; }
        float RawStartTime { get; set; }
        float RawEndTime { get; set; }
        float AlignedStartTime { get; set; }
        float AlignedEndTime { get; set; }
        float PeakTime { get; set; }
        float Area { get; set; }
        string Name { get; set; }
        int Color { get; set; }
        float PercentTotal { get; set; }
        bool CopyToResults { get; set; }
        FragmentTypeConstant FragmentType { get; set; }
    }

    /// <summary>
    /// The record the fragment finder fills for one fragment selection window.
    /// </summary>
    public interface IRNAFragment
    {
        float startTime { get; set; }
        float endTime { get; set; }
        float peakTime { get; set; }
        float height { get; set; }
        float estTime { get; set; }
        bool found { get; set; }
        int color { get; set; }
        int number { get; set; }
        string name { get; set; }
    }

    /// <summary>
    /// The settings of one fragment selection window: A (lower marker factor), B (previous fragment factor),
    /// C (offset), Sigma and the bounds, and what a fragment found there is.
    /// </summary>
    public interface IPeakSelectionSettings
    {
        float A { get; }
        float B { get; }
        float C { get; }
        float Sigma { get; }
        float LowerBound { get; }
        float UpperBound { get; }
        int Color { get; }
        bool CopyToResults { get; }
        FragmentTypeConstant FragmentType { get; }
        string Name { get; }
        void Init(float a, float b, float c, float sigma, float lowerBound, float upperBound);
    }
}
