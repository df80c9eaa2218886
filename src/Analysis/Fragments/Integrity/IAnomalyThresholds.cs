namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    /// <summary>
    /// The score above which each RIN anomaly is reported.
    /// </summary>
    public interface IAnomalyThresholds
    {
        float Region5S { get; }
        float Baseline { get; }
        float FastRegion { get; }
        float InterRegion { get; }
        float PostRegion { get; }
        float PrecursorRegion { get; }
        float PreRegion { get; }
        float RibosomalRatio { get; }
        float Unseen { get; }
    }
}
