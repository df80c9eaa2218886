namespace Agilent.Bioanalyzer.Analysis.Fragments
{
	using System;
    using Agilent.Bioanalyzer.DataContainer.DCEnum;

	/// <summary>
	/// A fragment is similar to a peak, usually derived from a peak by 
	/// changing the start and end time.  The fragment can then also
	/// be assigned a specific type and color (other peak properties
	/// may be available too, such as flags, but these are used mostly
	/// to control the analysis).  One will only report fragments and
	/// never peaks.
	/// </summary>
	public abstract class Fragment : IFragment
	{
		#region IComparable Members
		/// <summary>
		/// Ordering is by start time, except that fragments which Equals treats as the same compare
		/// as 0 even when their start times differ. Otherwise equal start times give -1.
		/// </summary>
		public int CompareTo(Object obj)
		{
			var fragment = obj as IFragment;
			if (fragment == null)
				throw new ArgumentException("obj is not an IFragment", "obj");

			// Equals comes first so that overlapping fragments sort as equal rather than by their
			// start times.
			if (Equals(obj))
				return 0;
			return (StartTime > fragment.StartTime) ? 1 : -1;
		}
		#endregion

		#region IComparable<IFragment> Members
		public int CompareTo(IFragment other)
		{
			if (other == null)
				throw new ArgumentNullException("other");

			if (Equals(other))
				return 0;
			return (StartTime > other.StartTime) ? 1 : -1;
		}
		#endregion

		#region Public operator methods
		/// <summary>
		/// Null-aware equality that defers to the tolerant Equals, so two distinct instances with
		/// close peak times compare as equal.
		/// </summary>
		public static bool operator == (Fragment fragment1, Fragment fragment2)
		{
			// If both are null, or both are same instance, return true.
			if (ReferenceEquals(fragment1, fragment2))
				return true;

            // If one is null, but not both, return false.
			if (((object)fragment1 == null) || ((object)fragment2 == null))
				return false;

			return fragment1.Equals(fragment2);
		}

		public static bool operator !=(Fragment fragment1, Fragment fragment2)
		{
            return !(fragment1 == fragment2);
		}

        /// <summary>
        /// A null fragment2 binds to CompareTo(IFragment), which throws ArgumentNullException.
        /// </summary>
        public static bool operator < (Fragment fragment1, Fragment fragment2)
        {
			// null fragment1 is not allowed (not supported).
			if (null == fragment1)
				throw new ArgumentNullException("fragment1");

			return fragment1.CompareTo(fragment2) < 0;
        }
        public static bool operator > (Fragment fragment1, Fragment fragment2)
        {
			// null fragment1 is not allowed (not supported).
			if (null == fragment1)
				throw new ArgumentNullException("fragment1");

			return fragment1.CompareTo(fragment2) > 0;
        }
		#endregion

        #region IEquatable<IFragment> Members
        /// <summary>
        /// Routed through Equals(object) so every equality path applies the same tolerance rule.
        /// </summary>
        public bool Equals(IFragment other)
		{
			return Equals((object)other); 
		}
		#endregion

		#region IFragment Members

		/// <summary>
		/// A fragment has a required start time property, initially
		/// copied from the peak marking the start, but then adjustable depending 
		/// on the detection algorithm and ultimately the user. 
		/// </summary>
		public abstract float StartTime { get; set; }
		
		/// <summary>
		/// A fragment has a required end time property, initially
		/// copied from the peak marking the end, but then adjustable depending
		/// on the detection algorithm and ultimately the user.
		/// </summary>
		public abstract float EndTime { get; set; }
		public abstract float RawStartTime { get; set; }
		public abstract float RawEndTime { get; set; }
		public abstract float AlignedStartTime { get; set; }
		public abstract float AlignedEndTime { get; set; }

		/// <summary>
		/// A fragment has a required peak time property, initially copied from the 
		/// corresponding peak, but subject to changes (usually not allowed to be
		/// adjusted by the user).
		/// </summary>
		public abstract float PeakTime { get; set; }

		/// <summary>
		/// A fragment has a required area property, initially copied from 
		/// the corresponding peak, but updated when the fragment is used 
		/// for integration of the result channel. This does not 
		/// determine the concentration of the fragment. 
		/// May be updated by user, but is automatically updated when the start
		/// or end time is modified.
		/// </summary>
		public abstract float Area { get; set; }

		/// <summary>
		/// A fragment has an optional name, does not have to be unique.
		/// </summary>
		public abstract String Name { get; set; }

		/// <summary>
		/// Color in RGB format
		/// </summary>
		public abstract int Color { get; set; }

		/// <summary>
		/// The percantage of TotalArea which this fragment represents
		/// </summary>
		public abstract float PercentTotal { get; set; }

		/// <summary>
		/// A Boolean property telling if the fragment was found (or should be reported) or not.
		/// </summary>
		public abstract bool CopyToResults { get; set; }

        /// <summary>
        /// A specific type of fragment
        /// </summary>
        public abstract FragmentTypeConstant FragmentType { get; set; }
		#endregion

		#region Object Members
		/// <summary>
		/// Two fragments is same if migration times have diff &lt; 0.05,
		/// and peaktimes for other is inside the start-/end time for this
		/// </summary>
		public override bool Equals(object obj)
		{
			// Any object that is not an IFragment, including null, is simply unequal.
			var fragment = obj as IFragment;
			if (fragment == null)
				return false;
			
			// The peaks must be very close and each peak time must lie inside the other fragment.
			return (Math.Abs(PeakTime - fragment.PeakTime) < 0.05f &&
				PeakTime > fragment.StartTime && PeakTime < fragment.EndTime &&
				fragment.PeakTime > StartTime && fragment.PeakTime < EndTime) ;
		}

		/// <summary>
		/// Returns a constant, since Equals matches fragments whose times differ within a tolerance.
		/// </summary>
		public override int GetHashCode()
		{
			// Equal fragments may have different peak, start and end times, so no time can be hashed.
			return 0;
		}
		#endregion
	}
}
