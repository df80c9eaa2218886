namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// AlignmentSection extends the Alignment class and carries the lower and upper unaligned bounds for an Alignment section
    /// </summary>
    public class AlignmentSection: Alignment
    {
        public AlignmentSection(float lowerMeasurementTime, float lowerTargetTime, float upperMeasurementTime, float upperTargetTime) : base(lowerMeasurementTime, lowerTargetTime, upperMeasurementTime, upperTargetTime)
        {
            // The bounds are kept in measurement time, not aligned time, so callers compare
            // unaligned times against them.
            StartTime = lowerMeasurementTime;
            EndTime = upperMeasurementTime;
        }

        public float EndTime { get; private set; }
        public float StartTime { get; private set; }
    }
}
