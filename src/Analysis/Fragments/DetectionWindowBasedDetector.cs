/*
 * Builds one fragment per selection setpoint from already detected peaks and a processed signal.
 * Detect clears the shared RNAFragmentFinder and loads it with peak arrays, optional refined peak
 * bounds and the signal. It then asks the finder for a fragment for each setpoint, optionally
 * corrects it, and adjusts the fragment's width, its spacing from the previous fragment and its
 * fit within the analysis window. The previous fragment's times carry from one setpoint to the
 * next, so the order of the setpoints shapes the result. Dispose releases the finder once, guarded
 * by a flag.
 */
namespace Agilent.Bioanalyzer.Analysis.Fragments
{
	using System;
	using System.Collections;
	using System.Collections.Generic;
	using System.Collections.ObjectModel;
	using Peaks;
	using Agilent.Bioanalyzer.DataContainer;
	using Agilent.Bioanalyzer.DataContainer.DCEnum;

	/// <summary>
	/// Uses the DetectionWindowParameters to detect fragments
	/// from a notch filtered signal with the previously dectected peaks.
	/// </summary>
	public class DetectionWindowBasedDetector : Detector, IDisposable
	{
		#region Constructors and Destructor

		/// <summary>
		/// Initializes a new instance of the DetectionWindowBasedDetector class
		/// </summary>
		public DetectionWindowBasedDetector(float analysisStartTime,
			float analysisEndTime, float fragmentMinDistance, float fragmentMinWidth,
			bool usePeakTimeCorrection, ChannelIdConstant resultChannel,
			Collection<FragmentSelectionSetpoint> fragmentSelectionSetpoints)
		{
			// Detect iterates this collection without a null check, so null is rejected here.
			if (null == fragmentSelectionSetpoints)
				throw new ArgumentNullException("fragmentSelectionSetpoints");

			rnaFragmentFinder = new RNAFragmentFinder();
			this.analysisStartTime = analysisStartTime;
			this.analysisEndTime = analysisEndTime;
			this.fragmentMinDistance = fragmentMinDistance;
			this.fragmentMinWidth = fragmentMinWidth;
			this.fragmentSelectionSetpoints = fragmentSelectionSetpoints;
			this.resultChannel = resultChannel;
			this.usePeakTimeCorrection = usePeakTimeCorrection;
		}
		#endregion

		#region Public and Internal methods
		/// <summary>
		/// Disposes of resources
		/// </summary>
		public void Dispose()
		{
			Dispose(true);
			GC.SuppressFinalize(this);
		}

		/// <summary>
        /// Given the signal, detects fragments with the specified parameters
        /// and returns them in a newly created FragmentCollection
        /// </summary>
		/// <returns>A new FragmentCollection with detected fragments</returns>
        /// <exception cref="ArgumentNullException">
        /// Thrown if signal is null
        /// </exception>
        public override FragmentCollection Detect<T1, T2>(PeakCollection<T1> peaks,
			PeakCollection<T2> refinedPeakBounds, Signal signal)
		{
			if (null == signal)
				throw new ArgumentNullException("signal");

			if (null == peaks)
				throw new ArgumentNullException("peaks");

			// With an empty signal or no peaks, the result is an empty collection, not one unfound
			// fragment per setpoint.
			if (signal.ProcessedSignal.Count <= 0 || peaks.Count <= 0)
				return new FragmentCollection();

			// With no lower marker, the first peak's time is used instead; the early return above
			// guarantees there is a first peak.
			float lowerMarkerTime = 0.0f;
			if (null != peaks.GetLowerMarker())
				lowerMarkerTime = peaks.GetLowerMarker().Time;
			else if (peaks.Count > 0) // in case there is no lower marker
				lowerMarkerTime = peaks[0].Time;

			// The finder is reused across Detect calls, so data from an earlier call must be
			// cleared before new peaks are loaded.
			rnaFragmentFinder.Clear();
			SetPeaks(rnaFragmentFinder, peaks);
			// Refined bounds are optional; when they are null or empty, the finder gets only the
			// data from SetPeaks.
			if (null != refinedPeakBounds && refinedPeakBounds.Count > 0)
				SetPeakBounds(rnaFragmentFinder, refinedPeakBounds);
			SetSignal(rnaFragmentFinder, signal);

			var fragments = new FragmentCollection();

			// This detection mode assumes that the setpoints are ordered by increasing migration times.
			float prevPeakTime = 0.0f;
			// These hold the previous fragment's start time and end time. They are assigned at the
			// bottom of the loop.
			float previousStartTime = 0.0f;
			float previousEndTime = 0.0f;
			foreach (FragmentSelectionSetpoint fragmentSelectionSetpoint in fragmentSelectionSetpoints)
			{
				var setpointsAdapter = new SetpointsAdapter(resultChannel, fragmentSelectionSetpoint);
				// A new adapter for each setpoint makes every added fragment a separate object;
				// the finder writes its result into it through IRNAFragment.
				var rnaFragmentAdapter = new RnaFragmentAdapter(signal.Alignment, false);
				IRNAFragment rnaFragment = rnaFragmentAdapter;

				rnaFragmentFinder.getPeakFragment(setpointsAdapter, lowerMarkerTime, prevPeakTime, true, rnaFragment);
				
				if (usePeakTimeCorrection)
					rnaFragmentFinder.correctPeakFragment(rnaFragment);

				if (rnaFragmentAdapter.found)
				{
					// This enforces the minimum width by moving the end. For example, start 20.0,
					// end 20.1 and minimum width 0.5 give end 20.5.
					if (rnaFragmentAdapter.EndTime - rnaFragmentAdapter.StartTime < fragmentMinWidth)
						rnaFragmentAdapter.EndTime = rnaFragmentAdapter.StartTime + fragmentMinWidth;

					// If the peak is not earlier than the previous one, the start is pushed to at
					// least the previous end plus the minimum distance. Otherwise the end is
					// pulled back to the previous start minus that distance. For example, previous
					// end 30.0, start 30.1 and distance 0.2 give start 30.2.
					if (rnaFragmentAdapter.PeakTime >= prevPeakTime)
					{
						if (rnaFragmentAdapter.StartTime - previousEndTime < fragmentMinDistance)
							rnaFragmentAdapter.StartTime = previousEndTime + fragmentMinDistance;
					}
					else
					{
						if (previousStartTime - rnaFragmentAdapter.EndTime < fragmentMinDistance)
							rnaFragmentAdapter.EndTime = previousStartTime - fragmentMinDistance;
					}

					// A start before the window is moved to analysisStartTime plus the minimum
					// distance, not to analysisStartTime itself; the end is handled the same way
					// at the other edge.
					if (rnaFragmentAdapter.StartTime < analysisStartTime)
						rnaFragmentAdapter.StartTime = analysisStartTime + fragmentMinDistance;

					if (rnaFragmentAdapter.EndTime > analysisEndTime)
						rnaFragmentAdapter.EndTime = analysisEndTime - fragmentMinDistance;
				}
				// Name, color and type come from the setpoint even when nothing was found. A
				// fragment that was not found is still added, but with CopyToResults false.
				rnaFragmentAdapter.Name = setpointsAdapter.Name;
				rnaFragmentAdapter.Color = setpointsAdapter.Color;
				rnaFragmentAdapter.FragmentType = setpointsAdapter.FragmentType;
				rnaFragmentAdapter.CopyToResults = rnaFragmentAdapter.found ? setpointsAdapter.CopyToResults : false;

				fragments.Add(rnaFragmentAdapter);
				// The previous times are taken from every fragment, found or not, so a fragment
				// that was not found still constrains the next one.
				previousStartTime = rnaFragmentAdapter.StartTime;
				previousEndTime = rnaFragmentAdapter.EndTime;
				prevPeakTime = rnaFragmentAdapter.PeakTime;
			}
			return fragments;
		}
		#endregion
		#region Private methods
		/// <summary>
		/// This fills four parallel arrays, so that index i holds the properties of the i-th peak
		/// in enumeration order.
		/// </summary>
		private static void GetPeakPropertyArrays<T>(ICollection<T> peaks, out float[] migrationTimes,
			out float[] heights, out float[] startTimes, out float[] endTimes)
			where T : class, IPeak
		{
			migrationTimes = new float[peaks.Count];
			heights = new float[peaks.Count];
			startTimes = new float[peaks.Count];
			endTimes = new float[peaks.Count];

			int i = 0;
			foreach (T peak in peaks)
			{
				migrationTimes[i] = peak.Time;
				heights[i] = peak.Height;
				startTimes[i] = peak.StartTime;
				endTimes[i] = peak.EndTime;
				i++;
			}
		}

		private static void SetPeakBounds<T>(RNAFragmentFinder rnaFragmentFinder, ICollection<T> peaks)
			where T : class, IPeak
		{
			if (null == rnaFragmentFinder)
				throw new ArgumentNullException("rnaFragmentFinder");

			if (null == peaks)
				throw new ArgumentNullException("peaks");

			float[] migrationTimes, heights, startTimes, endTimes;

			GetPeakPropertyArrays(peaks, out migrationTimes, out heights, out startTimes, out endTimes);

			rnaFragmentFinder.setPeakBounds(migrationTimes, heights, startTimes, endTimes);
		}

		private static void SetPeaks<T>(RNAFragmentFinder rnaFragmentFinder, ICollection<T> peaks)
			where T : class, IPeak
		{
			if (null == rnaFragmentFinder)
				throw new ArgumentNullException("rnaFragmentFinder");

			if (null == peaks)
				throw new ArgumentNullException("peaks");

			float[] migrationTimes, heights, startTimes, endTimes;

			GetPeakPropertyArrays(peaks, out migrationTimes, out heights, out startTimes, out endTimes);

			rnaFragmentFinder.setPeaks(migrationTimes, heights, startTimes, endTimes);
		}

		private static void SetSignal(RNAFragmentFinder rnaFragmentFinder, Signal signal)
		{
			if (null == rnaFragmentFinder)
				throw new ArgumentNullException("rnaFragmentFinder");

			if (null == signal)
				throw new ArgumentNullException("signal");

			// The signal is passed as its Y values together with StepX and StartX, not as timed
			// points.
			rnaFragmentFinder.setSignal(signal.ProcessedSignal.YValues(), signal.StepX, signal.StartX);
		}

		private void Dispose(bool disposing)
		{
			// The flag makes repeated Dispose calls do nothing after the first one.
			if (disposed)
				return;

			rnaFragmentFinder.Clear();
			rnaFragmentFinder.Dispose();
			disposed = true;
		}
		#endregion
		#region Private data
		readonly float analysisEndTime;
		readonly float analysisStartTime;
		readonly float fragmentMinDistance;
		readonly float fragmentMinWidth;
		readonly Collection<FragmentSelectionSetpoint> fragmentSelectionSetpoints;
		readonly ChannelIdConstant resultChannel;
		readonly RNAFragmentFinder rnaFragmentFinder;
		readonly bool usePeakTimeCorrection;
		bool disposed;
		#endregion
	}
}
