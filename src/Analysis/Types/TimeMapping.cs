/*
 * Pair of From and To values compared by value: two mappings are equal when both floats are equal.
 * The operators route through object.Equals, so null operands give false unless both are null.
 */
using System;

namespace Agilent.Bioanalyzer.Analysis.Types
{
    public class TimeMapping
    {
        public float From { get; set; }
        public float To { get; set; }

        public static bool operator ==(TimeMapping mapping1, TimeMapping mapping2)
        {
            return object.Equals(mapping1, mapping2);
        }

        public static bool operator !=(TimeMapping mapping1, TimeMapping mapping2)
        {
            return !object.Equals(mapping1, mapping2);
        }

        public bool Equals(TimeMapping other)
        {
            // Float comparison means a mapping holding NaN is not equal to an identical copy. The
            // == operator on the same instance is still true through the reference check in
            // object.Equals.
            return !ReferenceEquals(other, null) && (From == other.From && To == other.To);
        }

        public override bool Equals(object obj)
        {
            TimeMapping other = obj as TimeMapping;
            return other != null && Equals(other);
        }

        public override int GetHashCode()
        {
            return From.GetHashCode() ^ To.GetHashCode();
        }
    }
}
