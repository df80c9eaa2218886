using System;
using System.Collections.Generic;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    public class SignalPoint : IComparer<SignalPoint>, IComparable<SignalPoint>
    {
        public SignalPoint(float alignedX, float unalignedX, float y)
        {
            AlignedX = alignedX;
            UnalignedX = unalignedX;
            Y = y;
        }

        public float AlignedX { get; set; }
        public float UnalignedX { get; set; }
        public float Y { get; set; }

        public SignalPoint(SignalPoint point) : this(point.AlignedX, point.UnalignedX, point.Y)
        {
        }

        /// <summary>
        /// Overloads the == operator to correctly compare SignalPoint objects
        /// when null values are involved.
        /// </summary>
        public static bool operator ==(SignalPoint signalPoint1, SignalPoint signalPoint2)
        {
            // The casts to object keep these null checks from calling this operator again, which
            // would recurse without end.
            if( (object)signalPoint1 == null && (object)signalPoint2 == null ) { return true;}

            // A null left side with a non-null right side falls through here and returns false.
            return (((object)signalPoint1 != null) && (signalPoint1.Equals(signalPoint2)));
        }

        public static bool operator >(SignalPoint signalPoint1, SignalPoint signalPoint2)
        {
            // The left operand must not be null, or the CompareTo call throws.
            return signalPoint1.CompareTo(signalPoint2) > 0;
        }

        /// <summary>
        /// Overloads the != operator to correctly compare SignalPoint objects
        /// when null values are involved.  
        /// </summary>
        public static bool operator !=(SignalPoint signalPoint1, SignalPoint signalPoint2)
        {
            return !(signalPoint1 == signalPoint2);
        }

        public static bool operator <(SignalPoint signalPoint1, SignalPoint signalPoint2)
        {
            return signalPoint1.CompareTo(signalPoint2) < 0;
        }

        /// <summary>
        /// left and right must differ in AlignedX; if they are equal, the float division yields
        /// infinity or NaN instead of throwing. Example: left (0, 10, 2), right (4, 18, 10) and
        /// alignedX 1 give UnalignedX 12 and Y 4.
        /// </summary>
        public static SignalPoint Interpolate(SignalPoint left, SignalPoint right, float alignedX)
        {
            return new SignalPoint(
                alignedX,
                left.UnalignedX + (alignedX - left.AlignedX) * (right.UnalignedX - left.UnalignedX)/ (right.AlignedX - left.AlignedX),
                left.Y + (alignedX - left.AlignedX) * ((right.Y - left.Y)/(right.AlignedX - left.AlignedX))
                );
        
        }

        /// <summary>
        /// Calculates and returns the distance between two SignalPoints' X coordinates.
        /// The useAligned parameter indicates which X coordinate value (AlignedX or UnalignedX) to use.
        /// </summary>
        public float DistanceX(SignalPoint point, bool useAligned)
        {
            if (point == null)
                throw new ArgumentNullException("point");

            return Math.Abs(point.X(useAligned) - X(useAligned));
        }

        public override bool Equals(object obj)
        {
            // if its null, return false. Check for null
            if (ReferenceEquals(null, obj)) return false;
            // if its the same object, return true.
            if (ReferenceEquals(this, obj) ) return true;
            // The exact type check means an instance of a derived type is never equal to a plain
            // SignalPoint.
            if (obj.GetType() != typeof(SignalPoint)) return false;
            return Equals((SignalPoint)obj);
        }

        public bool Equals(SignalPoint other)
        {
            if (ReferenceEquals(null, other)) return false;
            if (ReferenceEquals(this, other)) return true;
            // Floats are compared exactly, so a point holding NaN is only equal to itself by
            // reference, never to a copy.
            return other.AlignedX == AlignedX && other.UnalignedX == UnalignedX && other.Y == Y;
        }

        /// <summary>
        /// Overrides the object's GetHashCode method
        /// </summary>
        public override int GetHashCode()
        {
            // The multiplications may overflow; unchecked lets them wrap instead of throwing.
            unchecked
            {
                // The hash is built from mutable properties, so a point must not be changed while
                // it is a key in a hash set or dictionary.
                int result = AlignedX.GetHashCode();
                result = (result * 397) ^ UnalignedX.GetHashCode();
                result = (result * 397) ^ Y.GetHashCode();
                return result;
            }
        }

        /// <summary>
        /// Calculates this point's Y coordinate value relative to left and right using linear interpolation.
        /// The AlignedX of the point is used as the X coordinate to calculate the Y value.
        /// This function does not change this point's AlignedX, UnalignedX, or Y coordinates.
        /// </summary>
        public SignalPoint Interpolate(SignalPoint left, SignalPoint right)
        {
            return Interpolate(left, right, AlignedX);
        }
        
        /// <summary>
        /// Shifts the original values and aligned values.
        /// </summary>
        public void ShiftX(float shift)
        {
            // Both X values move by the same amount and Y stays unchanged.
            AlignedX += shift;
            UnalignedX += shift;
        }

        /// <summary>
        /// Returns the aligned or unaligned X coordinate for this point.
        /// </summary>
        public float X(bool aligned)
        {
            return (aligned ? AlignedX : UnalignedX);
        }

        /// <summary>
        /// Allows sorting in a collection.
        /// </summary>
        public int CompareTo(SignalPoint other)
        {
            if (other == null)
                return 1;
            // Ordering uses only AlignedX, so two points can compare as 0 and still be unequal
            // under Equals.
            if (AlignedX > other.AlignedX)
                return 1;
            else if (AlignedX < other.AlignedX)
                return -1;
            return 0;
        }

        /// <summary>
        /// Compares the AlignedX value of the two points, stating which comes first between the two.
        /// </summary>
        /// <param name="signalPoint1">A signal point</param>
        /// <param name="signalPoint2">A signal point.</param>
        public int Compare(SignalPoint signalPoint1, SignalPoint signalPoint2)
        {
            // Null sorts before any point.
            if (signalPoint1 == null && signalPoint2 == null)
                return 0;
            else if (signalPoint1 == null)
                return -1;
            else if (signalPoint2 == null)
                return 1;
            else if (signalPoint1.AlignedX > signalPoint2.AlignedX)
                return 1;
            else if (signalPoint1.AlignedX < signalPoint2.AlignedX)
                return -1;
            else
                return 0;
        }
    }
}
