/*
 * Flags peaks whose signal-to-noise ratio is below a threshold set for their peak type in the
 * sample's noise-flagging setpoints. TransformSample fetches or creates the setpoint for the
 * current channel. It stops if that setpoint has already succeeded or is not applied. Otherwise it
 * turns the threshold list into a type-to-threshold map and checks every peak against every entry,
 * adding one error flag for each failing match. Marking the setpoint succeeded at the end keeps
 * later calls on the same sample from flagging the same peaks again.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
	/// <summary>
    /// Transformation for noise flagging
	/// </summary>
	[ProgId("VDT_NoiseFlagging")]
    [ComVisible(true)]
    [Guid("92BD4040-C03D-411b-8970-4097CACFFD53")]
	public sealed class VDT_NoiseFlagging : BaseTransformation, ITransformDisp
	{
		protected override void TransformSample()
		{
			if (!IsAnalysisRunning) { return; }

		    DAMNoiseFlagging thresholds = ActiveSample.SampleSetpoints.DAMNoiseFlagging.ItemEnsure(SetpointChannel);
            if (thresholds.Succeeded) return;
		    if (!thresholds.Apply) return;

		    Dictionary<PeakType, float> peaktypeThresholds = GetPeaktypeThresholds(thresholds);

		    foreach (DataContainerPeak peak in ActiveSample.Peaks)
		    {
		        float snr = peak.SignalToNoiseRatio;
		        // Peaks with a negative ratio are never flagged.
		        if (snr < 0) continue;
		        foreach (KeyValuePair<PeakType, float> pair in peaktypeThresholds)
		        {
		            // A peak that matches several mapped types is tested against each of them, so
		            // it can receive more than one flag.
		            if (peak.IsType(pair.Key))
		            {
		                if (snr < pair.Value)
		                {
		                    var sb = new System.Text.StringBuilder();
		                    if (peak.IsUpperMarker)
		                    {
		                        sb.Append("Upper marker signal-to-noise too low");
		                    }
		                    else if (peak.IsLowerMarker)
		                    {
		                        sb.Append("Lower marker signal-to-noise too low");
		                    }
		                    else
		                    {
		                        // Peak ids are shown one-based: a peak with Id 3 yields
		                        // "Signal-to-noise of peak 4 (observation) too low", with the
		                        // parenthesised part only when the observation is non-empty.
		                        sb.Append(string.Format(CultureInfo.InvariantCulture, "Signal-to-noise of peak {0}", 1 + peak.Id));
		                        string observation = peak.Observation;
		                        if (observation.Length > 0)
		                        {
		                            sb.Append(string.Format(CultureInfo.InvariantCulture, " ({0})", observation));
		                        }
		                        sb.Append(" too low");
		                    }

                            ActiveSample.Errors.AddError(
                                new Flag(Flag.NoiseSNRTooLow, sb.ToString()),
                                ActiveSample.SetpointChannel,
                                ActiveSample.ResultChannel);
		                }
		            }
		        }
		    }

		    thresholds.Succeeded = true;
		}

		private static Dictionary<PeakType, float> GetPeaktypeThresholds(DAMNoiseFlagging damNoiseFlagging)
		{
		    Dictionary<PeakType, float> peaktypeThresholds = new Dictionary<PeakType, float>();
		    foreach (PeakThreshold thresh in damNoiseFlagging.PeakThresholds)
		    {
		        // Dictionary.Add throws ArgumentException when two entries map to the same peak
		        // type, so each type may appear only once in the setpoint list.
		        peaktypeThresholds.Add(DataContainerPeak.PeakTypeFromInt(thresh.PeakType), thresh.Threshold);
		    }
		    return peaktypeThresholds;
		}
	}
}
