/*
 * Computes a sample's total area and concentration, then finds its fragments. From those fragments
 * it derives per-fragment area and percent, rRNA contamination, a fragment ratio and region
 * points. TransformSample must call ReadFromDc first, because every later step reads the
 * setpoints, signal and result channels cached in the fields. Fragments come from peak-based
 * detection, using data container peaks, twelve-tone peaks or both, or else from the predefined
 * fragment setpoints. Between StartMeasure and EndMeasure the data container is neither reset nor
 * written, and only the measure field (the total rRNA area) is updated for GetMeasure.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer;
using Agilent.Bioanalyzer.Analysis.Fragments;
using Agilent.Bioanalyzer.Analysis.Fragments.Integrity;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.Analysis.Types.Collections;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using FragmentCollection = Agilent.Bioanalyzer.Analysis.Fragments.FragmentCollection;
using IFragment = Agilent.Bioanalyzer.Analysis.Fragments.IFragment;
using Fragment = Agilent.Bioanalyzer.DataContainer.Fragment;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    /// <summary>
    /// This transformation detects fragments in the electropherogram.
    /// The fragments are then used to calculate rRNA contamination
    /// and fragment ratio, and also to provide region points for RIN.
    /// </summary>
    [ComVisible (true)]
    [Guid ("9BE4C784-CCB9-440b-833D-71700501730F")]
    [ProgId ("VDT_FragmentNET")]
    [ComDefaultInterface (typeof (ITransformDisp))]
    public class VDT_FragmentNET : BaseTransformation, ITransformDisp, IProvideResultMeasure2
    {
        #region Class Data

        /// <summary>
        /// Fragment setpoint channel; if it is missing, ReadFragmentSetpointsFromDc creates it with
        /// Apply set. WriteResults also stores raw-time copies of the fragments in it.
        /// </summary>
        DAMFragment2                     damFragment;
        Collection<FragmentSelectionSetpoint>    fragmentSelectionSetpoints;

        DARFragment                  darFragment;
        DARConcentration             darConcentration;

        DAMCommon                    damCommon;

        /// <summary>
        /// Fragments built from the setpoints; they are used instead of detection when dynamic time
        /// windows are off.
        /// </summary>
        FragmentCollection           predefinedFragments;
        
        float                        analysisStartTime;
        float                        analysisEndTime;
        float                        fragmentMinDistance;
        float                        fragmentMinWidth;
        bool                         useDynamicTimeWindows;
        bool                         usePeakTimeCorrection;
        bool                         use12TonePeakBounds;
        bool                         use12TonePeaks;
        bool                         useRawDataFor12Tone;
        /// <summary>
        /// Sample signal cached by ReadSignalFromDc; detection and the per-fragment area
        /// calculation read it.
        /// </summary>
        Signal signal;
        /// <summary>
        /// While true, TransformSample skips ResetResults and WriteResults returns at once, so
        /// stored results stay as they were.
        /// </summary>
        bool measuring = false;
        /// <summary>
        /// Total rRNA fragment area from the latest CalcFinalFragmentProperties run, returned by
        /// GetMeasure.
        /// </summary>
        float measure = 0;
        #endregion

        #region ITransformDisp Members
        [ComVisible(true)]
        public float GetMeasure(ref object dispatch)
        {
            // The dispatch argument is not read.
            return measure;
        }
        [ComVisible(true)]
        public void StartMeasure()
        {
            measuring = true;
        }
        [ComVisible(true)]
        public void EndMeasure()
        {
            measuring = false;
        }
        #endregion

        #region Transformation Protocol

        protected override void TransformSample ()
        {
            // Must come first: ResetResults and every later step use the channels and setpoints
            // cached here.
            ReadFromDc ();
            if (!measuring) ResetResults ();

            // An early return here leaves the results reset, with Succeeded false, unless
            // measuring.
            if (!IsAnalysisRunning || !damFragment.Apply) return;

            // The lower marker area is excluded from the total, so percentages and contamination
            // refer to the sample signal alone.
            float totalArea = TotalArea () - LowerMarkerArea();
            float totalConcentration = TotalConcentration (totalArea);

            PeakCollection<DataContainerPeak> dcPeaks = null;
            // With twelve-tone peaks in use, data container peaks are not needed and dcPeaks stays
            // null.
            if (!use12TonePeaks)
            {
                dcPeaks = ActiveSample.Peaks;
                if (dcPeaks.Count <= 0)
                {
                    WriteResults (totalArea, totalConcentration);
                    return;
                }
            }

            PeakCollection<DAPeak> dynamicPeaks = null;
            if (use12TonePeakBounds || use12TonePeaks) {
                              
                Do12ToneIntegration (out dynamicPeaks);
                // With no peaks found, the sample still gets totals written and Succeeded set,
                // with no fragments.
                if (use12TonePeaks && dynamicPeaks.Count <= 0)
                {
                    WriteResults (totalArea, totalConcentration);
                    return;
                }
            }

            FragmentCollection dcFragments;

            if (useDynamicTimeWindows) {
                if (dynamicPeaks == null || dynamicPeaks.Count <= 0) {
                    // Reached only when twelve-tone peaks are off, because an empty twelve-tone
                    // result has already returned, so dcPeaks is set and non-empty here.
                    dcFragments = DoFragmentDetection<DataContainerPeak> (dcPeaks);
                } else if (use12TonePeaks) {
                    dcFragments = DoFragmentDetection<DAPeak> (dynamicPeaks);
                } else 
                {
                    // Bounds-only mode: the union of both peak sets is searched for fragments,
                    // while the twelve-tone peaks serve as the refined bounds.
                    PeakCollection<IPeak> peaks = MergePeakBoundsIntoPeaks<DataContainerPeak, DAPeak>(dcPeaks, dynamicPeaks);
                    dcFragments = DoFragmentDetection<IPeak, DAPeak>(peaks, dynamicPeaks);
                }
            } else
            {
                dcFragments = predefinedFragments;
            }

            float rnaContamination,fragRatio;
            float[] regionBounds;
			// Throws when totalArea is zero, and the exception is not caught in this method.
			CalcFinalFragmentProperties(totalArea,dcFragments,out rnaContamination,out fragRatio,out regionBounds);

            WriteResults(totalArea, totalConcentration, dcFragments, rnaContamination, fragRatio, regionBounds);
        }

        /// <summary>
        /// Copies both sequences into sets of IPeak and combines them with the set union operator
        /// into a sorted peak collection.
        /// </summary>
        private static PeakCollection<IPeak> MergePeakBoundsIntoPeaks<T1,T2>(IEnumerable<T1> peaks, IEnumerable<T2> refinedPeakBounds) 
            where T1: class, IPeak where T2: class, IPeak
        {
            Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<IPeak> p1 = new Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<IPeak>();
            foreach (T1 o in peaks) p1.Add(o);
 
            Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<IPeak> p2 =  new Agilent.Bioanalyzer.Analysis.Types.Collections.SortedSet<IPeak>();           
            foreach (T2 o in refinedPeakBounds) p2.Add(o);
            return new SortedPeakCollection<IPeak>((Set<IPeak>)p1 | (Set<IPeak>)p2);
        }

        /// <summary>
        /// Integrates the processed signal over the sample baseline's index range, ignoring
        /// negative area. Time correction and alignment follow the assay and the sample.
        /// </summary>
        float TotalArea ()
        {
            Area a = new Area();
            a.UseTimeCorrection = Assay.DAMAssayInfoMolecular.UseTimeCorrectedAreas;
            a.UseAligned = ActiveSample.UseAlignedTime;
            a.IgnoreNegativeAreas = true;

            Baseline b = ActiveSample.Baseline;

            return a.Calculate (ActiveSample.Signal.ProcessedSignal, b, b.StartIndex, b.EndIndex);
        }

        float LowerMarkerArea()
        {
            // Returns 0 when the sample has no lower marker, so the total area is then left
            // unchanged.
            IPeak lm = ActiveSample.Peaks.GetLowerMarker();
            if (lm == null)
                return 0;
            Area area = new Area();
            area.UseTimeCorrection = Assay.DAMAssayInfoMolecular.UseTimeCorrectedAreas;
            area.UseAligned = ActiveSample.UseAlignedTime;
            area.IgnoreNegativeAreas = true;

            SignalPointCollection s = ActiveSample.Signal.ProcessedSignal;

            // The marker's start and end times are mapped to the nearest signal indices, and the
            // sample baseline is used.
            return area.Calculate(s, ActiveSample.Baseline, s.FindNearestIndex(lm.StartTime), s.FindNearestIndex(lm.EndTime));
        }

        float TotalConcentration (float totalArea)
        {
            // The ladder itself is assigned the assay's ladder concentration directly.
            if (ActiveSample == ReferenceLadder) return Assay.DAMAssayInfoMolecular.LadderConcentration;

            // Avoids calculating against a reference ladder whose total area is zero.
            if (ReferenceLadder.TotalArea == 0) return 0;

            return Concentration.Calculate(totalArea,Assay.DAMAssayInfoMolecular.LadderConcentration,ReferenceLadder.TotalArea);
        }

        void Do12ToneIntegration (out PeakCollection<DAPeak> peaks)
        {
            float lowerMarkerSlope, baseLineDetectSlope;
            CalcSlopeValues (out lowerMarkerSlope, out baseLineDetectSlope);

            // The integrator starts with the lower marker slope at the analysis start. A timed
            // event switches it to the detection slope, but only when the two slopes differ.
            TwelveToneIntegrator integrator = new TwelveToneIntegrator(0.06f,lowerMarkerSlope,this.analysisStartTime);
            if (baseLineDetectSlope != lowerMarkerSlope)
                integrator.AddTimedEvent(TimedEvent.SlopeSensitivity(EndOfLowerMarkerDetectionArea(),baseLineDetectSlope));

            integrator.Integrate(ActiveSample.Signal,useRawDataFor12Tone,out peaks);
        }

        /// <summary>
        /// Worked example with maxHeight 100 and baseline 0: the detection slope is 10, which
        /// exceeds 0.8, and 100*0.0127 gives 1.27, so the lower marker slope becomes 1.27. With
        /// maxHeight 20 and baseline 2: the detection slope is 1.8, but 0.254 is below 0.8, so the
        /// lower marker slope stays 0.8.
        /// </summary>
        void CalcSlopeValues (out float lowerMarkerSlope, out float fragmentDetectionSlope)
        {
            lowerMarkerSlope = 0.8f;
            fragmentDetectionSlope = 1.0f;

            float maxHeight = ActiveSample.Signal.ProcessedSignal.MaxYValue (analysisStartTime, analysisEndTime);

            float baselineNiveau = ActiveSample.Baseline.Niveau;
            if (maxHeight > baselineNiveau) {
                fragmentDetectionSlope = (maxHeight - baselineNiveau) * 0.1f;
            }

            if (fragmentDetectionSlope > lowerMarkerSlope) {
                float heightSlope = maxHeight * 0.0127f;
                if (heightSlope > lowerMarkerSlope) {
                    lowerMarkerSlope = heightSlope;
                }
            }
        }

        /// <summary>
        /// Returns the end of the first third of the analysis range; for example, 20 to 50 gives
        /// 30. damCommon is set by ReadCommonSetpointsFromDc.
        /// </summary>
        float EndOfLowerMarkerDetectionArea ()
        {
            if (damCommon == null)
                throw new AnalysisException ("_damCommonChannel");

            float analysisStart = damCommon.MinAnalysisRange;
            float analysisEnd = damCommon.MaxAnalysisRange;

            return analysisStart + (analysisEnd - analysisStart) / 3.0f;
        }

        FragmentCollection DoFragmentDetection<T1, T2> (PeakCollection<T1> peaks, PeakCollection<T2> refinedPeakBounds)
            where T1 : class, IPeak where T2: class, IPeak
        {
            // The detector is disposed once Detect returns.
            using (DetectionWindowBasedDetector fragmentDetector =
                new DetectionWindowBasedDetector (analysisStartTime, analysisEndTime,
                                                  fragmentMinDistance, fragmentMinWidth,
                                                  usePeakTimeCorrection, ResultChannel,
                                                  fragmentSelectionSetpoints)) {
                return fragmentDetector.Detect<T1,T2>(peaks, refinedPeakBounds, signal);
            }
        }

        FragmentCollection DoFragmentDetection<T> (PeakCollection<T> peaks) where T : class, IPeak
        {
            // One peak set serves as both the peaks and their refined bounds.
            return DoFragmentDetection<T, T>(peaks, peaks);
        }

		void CalcFinalFragmentProperties(float totalArea,FragmentCollection fragments,out float rnaContamination,out float fragmentRatio,out float[] regionBounds)
		{
			if(fragments == null) throw new ArgumentNullException("fragments");
			// A zero total would make PercentTotal and the contamination divide by zero.
			if(totalArea == 0) throw new AnalysisException("totalArea");

			Area area = new Area();
			area.UseTimeCorrection = Assay.DAMAssayInfoMolecular.UseTimeCorrectedAreas;
			area.UseAligned = ActiveSample.UseAlignedTime;
			area.IgnoreNegativeAreas = true;

			SignalPointCollection s = signal.ProcessedSignal;
			float totalRRNAArea = 0;
			foreach (IFragment f in fragments) {
				int beginIdx = s.FindNearestIndex(f.StartTime);
				int endIdx = s.FindNearestIndex(f.EndTime);
				// Each fragment gets its own baseline, built from only the signal points at its
				// start and end indices, rather than the sample baseline.
				SignalPointCollection p = new SignalPointCollection();
				p.Add(s[beginIdx]);
				p.Add(s[endIdx]);
				Baseline baseline = new Baseline(signal.ProcessedSignal,p);
				f.Area = area.Calculate(signal.ProcessedSignal,baseline,beginIdx,endIdx);
				// For example, a fragment area of 5 against a total of 200 gives 2.5 percent.
				f.PercentTotal = (f.Area * 100.0f) / totalArea;
				// The area is summed for the six rRNA fragment types only.
				if (FragmentTypeConstant.frg_RRNA28 == f.FragmentType
					|| FragmentTypeConstant.frg_RRNA18 == f.FragmentType
					|| FragmentTypeConstant.frg_RRNA28h == f.FragmentType
					|| FragmentTypeConstant.frg_RRNA18h == f.FragmentType
					|| FragmentTypeConstant.frg_RRNAil == f.FragmentType
					|| FragmentTypeConstant.frg_RRNAiu == f.FragmentType)
				{
					totalRRNAArea += f.Area;
				}
			}

            // Updated whether or not measuring is on.
            measure = totalRRNAArea;
			rnaContamination = (totalRRNAArea * 100.0f) / totalArea;
            // The ratio is the area of the first of the second type group divided by the first of
            // the first group. Areas 4 and 8 give 2.0. It is 0 when either is missing or the
            // divisor area is not positive.
            IFragment f1 = fragments.GetFirstFragmentOfTypes(FragmentTypeConstant.frg_RRNA28, FragmentTypeConstant.frg_RRNA18, FragmentTypeConstant.frg_RRNAil);
            IFragment f2 = fragments.GetFirstFragmentOfTypes(FragmentTypeConstant.frg_RRNA28h, FragmentTypeConstant.frg_RRNA18h, FragmentTypeConstant.frg_RRNAiu);
            if (f1 != null && f2 != null)
            {
                if (f1.Area > 0.0)
                    fragmentRatio = f2.Area / f1.Area;
                else
                    fragmentRatio = 0.0f;
            }
            else
            {
                fragmentRatio = 0.0f;
            }

			// Region points come from the analysis range and the final fragments.
			regionBounds = new FragmentRegionsDecorator(analysisStartTime,analysisEndTime,fragments).ToRegionPoints();
		}

        #endregion

        #region Reading/Writing Results to DC

        /// <summary>
        /// Order matters: common setpoints supply the analysis times, and the signal must be read
        /// before fragment setpoints, since predefined fragments use signal.Alignment.
        /// </summary>
        void ReadFromDc ()
        {
            ReadCommonSetpointsFromDc ();
            ReadSignalFromDc ();
            ReadFragmentSetpointsFromDc ();
            ReadResultsFromDc ();
        }

        void ReadSignalFromDc ()
        {
            signal = ActiveSample.Signal;
        }

        void ReadResultsFromDc ()
        {
            darFragment = ActiveSample.ResultStructures.DARFragment.ItemEnsure (ResultChannel);
            darConcentration = ActiveSample.ResultStructures.DARConcentration.ItemEnsure (ResultChannel);
            
        }

        void ReadFragmentSetpointsFromDc ()
        {
            DAMFragment2Collection damFragments = ActiveSample.SampleSetpoints.DAMFragment2;
            // A missing channel is created with Apply set, so fragment analysis runs by default.
            if (!damFragments.Exists (SetpointChannel)) {
                damFragment = damFragments.Add (SetpointChannel);
                damFragment.Apply = true;
            } else {               
                damFragment = ActiveSample.SampleSetpoints.DAMFragment2.Item(SetpointChannel);
            }

            fragmentMinDistance = damFragment.FragmentsMinDistance;
            fragmentMinWidth = damFragment.FragmentMinWidth;
            useDynamicTimeWindows = damFragment.UseDynamicTimeWindows;
            usePeakTimeCorrection = damFragment.UsePeakTimeCorrection;
            use12TonePeakBounds = damFragment.Use12TonePeakBounds;
            use12TonePeaks = damFragment.Use12TonePeaks;
            useRawDataFor12Tone = damFragment.UseRawDataFor12Tone;
            // The selection setpoints and predefined fragments are rebuilt on every run, so
            // nothing carries over from a previous sample.
            fragmentSelectionSetpoints = new Collection<FragmentSelectionSetpoint>();
            for (int i=0; i<damFragment.FragmentSelectionSetpoints.Count; i++)
            {
                fragmentSelectionSetpoints.Add(damFragment.FragmentSelectionSetpoints.ItemAt(i));
            }

            predefinedFragments = new FragmentCollection();
            foreach (Fragment f in damFragment.Fragments) {
                predefinedFragments.Add(new DataContainerFragment(f,
                    signal.Alignment, false, true));
            }
        }

        void ReadCommonSetpointsFromDc ()
        {
            damCommon = ActiveSample.SampleSetpoints.DAMCommon.Item(SetpointChannel);
            analysisStartTime = damCommon.MinAnalysisRange;
            analysisEndTime = damCommon.MaxAnalysisRange;
        }

        void ResetResults ()
        {
            // Clears both result channels to zero, empty and not succeeded before any new
            // calculation.
            darFragment.RegionEndpoints = new float[0];
            darFragment.rRNAContamination = 0;
            darFragment.rRNARatio = 0;
            darFragment.Succeeded = false;
            darFragment.Fragments.DeleteAll ();

            darConcentration.Succeeded = false;
            darConcentration.TotalConcentration = 0;
        }

        void WriteResults(float totalArea, float totalConcentration)
        {
            // Used for early exits: it writes the totals with no fragments, zero contamination and
            // ratio, and empty region bounds, still marking success.
            WriteResults (totalArea, totalConcentration, new FragmentCollection(), 0.0f, 0.0f, new float[0]);
        }

        void WriteResults (float totalArea, float totalConcentration,
                           IEnumerable<IFragment> fragments, float rnaContamination, 
                           float fragmentRatio, float[] regionBounds)
        {
            // While measuring, nothing is written.
            if (measuring) return;
            ActiveSample.TotalArea = totalArea;

            darFragment.rRNAContamination = rnaContamination;
            darFragment.rRNARatio = fragmentRatio;
            darFragment.RegionEndpoints = regionBounds;

            darConcentration.TotalConcentration = totalConcentration;
            darConcentration.Succeeded = true;

            darFragment.Succeeded = true;
            damFragment.Succeeded = true;
            // Stored setpoint fragments are replaced on each run.
            damFragment.Fragments.DeleteAll ();
            int number = 0;

            foreach (IFragment dcf in fragments) {
                // Only fragments flagged CopyToResults are stored, numbered consecutively from 1
                // in that order.
                if (dcf.CopyToResults) {
                    number++;
                    Fragment storedFragment;
                    // Pass 0 writes the result fragment with aligned times and pass 1 writes the
                    // setpoint fragment with raw times. All other properties are identical.
                    for (int i = 0; i < 2; i++) {
                        if (i == 0) {
                            storedFragment = darFragment.Fragments.Add(number);
                            storedFragment.StartTime = dcf.AlignedStartTime;
                            storedFragment.EndTime = dcf.AlignedEndTime;
                        } else {
                            storedFragment = damFragment.Fragments.Add(number);
                            storedFragment.StartTime = dcf.RawStartTime;
                            storedFragment.EndTime = dcf.RawEndTime;
                        }
                        storedFragment.Number = number;
                        storedFragment.Area = dcf.Area;
                        storedFragment.Color = dcf.Color;
                        storedFragment.FragmentPeakTime = dcf.PeakTime;
                        storedFragment.Name = dcf.Name;
                        storedFragment.PercentTotal = dcf.PercentTotal;
                        storedFragment.FragmentType = dcf.FragmentType;
                        storedFragment.Succeeded = true;

                        // If the standard curve throws, the sizes are left unset but the fragment
                        // is still stored.
                        try {
                            storedFragment.StartSize = (int)ReferenceLadder.StandardCurve.Size(dcf.AlignedStartTime);
                            storedFragment.EndSize = (int)ReferenceLadder.StandardCurve.Size(dcf.AlignedEndTime);
                        } catch (AnalysisException) {
                        }
                    }
                }
            }
        }
        #endregion
    }
}
