namespace Agilent.Bioanalyzer.Analysis.Types
{
    /// <summary>
    /// One point of a standard curve: the (aligned) migration time of a ladder peak, its size and its area.
    /// </summary>
    public class StandardCurvePoint
    {
        public StandardCurvePoint(float time, float size, float area)
        {
            Time = time;
            Size = size;
            Area = area;
        }

        public float Time { get; set; }

        public float Size { get; set; }

        public float Area { get; set; }

        /// <summary>
        /// A point at this point's time whose size lies on the straight line through left and right.
        /// </summary>
        public StandardCurvePoint Interpolate(StandardCurvePoint left, StandardCurvePoint right)
        {
            float size = left.Size + (Time - left.Time) * (right.Size - left.Size) / (right.Time - left.Time);
            return new StandardCurvePoint(Time, size, Area);
        }
    }
}
