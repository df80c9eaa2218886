using System;

namespace Agilent.Bioanalyzer.Analysis
{
    /// <summary>
    /// Alignment transports the alignment parameters and holds methods to align and unalign times.
    /// </summary>
    public class Alignment
    {
        /// <summary>
        /// Constructor takes bias and scale.
        /// </summary>
        public Alignment(float bias, float scale)
        {
            // Unalign divides by Scale, so a zero scale is refused here.
            if (scale <= 0) throw new ArgumentOutOfRangeException("scale");
            Scale = scale;
            Bias = bias;
        }

        public Alignment(float lowerMeasurementTime, float lowerTargetTime, float upperMeasurementTime, float upperTargetTime)
        {
            // Equal measurement times would divide by zero; unlike the other constructor, a zero
            // or negative scale is not rejected here.
            if (upperMeasurementTime == lowerMeasurementTime) throw new ArgumentOutOfRangeException("upperMeasurementTime", "upperMeasurementTime == lowerMeasurementTime");
            // Line through two points: measured 10 and 20 mapped to 30 and 50 give Scale 2 and
            // Bias 10.
            Scale = (upperTargetTime - lowerTargetTime) / (upperMeasurementTime - lowerMeasurementTime);
            Bias = lowerTargetTime - lowerMeasurementTime*Scale;
        }

        /// <summary>
        /// Scale of alignment
        /// </summary>
        public float Scale { get; private set; }

        /// <summary>
        /// Bias of alignment
        /// </summary>
        public float Bias { get; private set; }

        /// <summary>
        /// Align an unaligned time
        /// </summary>
        public float Align(float unalignedTime)
        {
            return unalignedTime*Scale + Bias;
        }

        /// <summary>
        /// Unalign an aligned time
        /// </summary>
        public float Unalign(float alignedTime)
        {
            // Exact inverse of Align; with Scale 2 and Bias 10, aligned 50 returns 20.
            return (alignedTime - Bias)/Scale;
        }
    }
}
