/*
 * Computes each user peak's share of the summed user-peak area and stores the total area and the
 * rounded percentages in the sample's results. TransformSample first loads the peaks, the
 * integrator result and the setpoint, then zeroes the old results. Only after that does it check
 * whether analysis is running and the setpoint applies, so stale percentages are cleared even when
 * nothing is computed. Percentages are calculated only for a positive total, then rounded so that
 * the last peak absorbs the rounding remainder.
 */
using System;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
	/// <summary>
	/// Berechnet die relative Flaeche der Usr par peaks.
	/// </summary>
	[ComVisible(true)]
	[ProgId("VDT_PeakPercentOfTotal")]
    [Guid("AC28EF74-E6B4-4324-A2EC-E1605517C3B2")]
	public sealed class VDT_PeakPercentOfTotal : BaseTransformation, ITransformDisp
	{
	    private DAMPeakPercentOfTotal damPeakPercentOfTotal;
	    private DARIntegrator darIntegrator;
	    private PeakCollection<DataContainerPeak> peaks;

	    /// <see cref="BaseTransformation.TransformSample" />
	    protected override void TransformSample()
		{
            ReadFromDC();
            ResetResults();
            if (!IsAnalysisRunning || !damPeakPercentOfTotal.Apply) { return; }

            // Which peaks count depends on whether the sample is a ladder. Only these peaks enter
            // the total and receive percentages, while ResetResults zeroes every peak.
            PeakCollection<DataContainerPeak> peaksOfInterest = peaks.FindUserPeaks(ActiveSample.IsLadder);

            // aufsummieren
            float totalArea = peaksOfInterest.TotalArea;

            // zeitgleich ueberpruefen, ob total area zulaessig ist
            if (totalArea > 0)
            {
                // Prozent des Gesamtareals ausrechnen
                CalcPercentOfTotal(totalArea, peaksOfInterest); 
            }
            WriteResults(true, totalArea, peaksOfInterest);
        }

        private static void CalcPercentOfTotal(float totalArea, PeakCollection<DataContainerPeak> peaksOfInterest)
        {
            foreach (DataContainerPeak peak in peaksOfInterest)
            {
                // Example: areas 10, 20 and 30 give a total of 60 and shares of 16.67, 33.33 and
                // 50 before rounding.
                peak.PercentOfTotal = peak.Area * 100f / totalArea;
            }
        }

        /// <summary>
        /// Reads the DC.
        /// </summary>
        private void ReadFromDC()
        {
            peaks = ActiveSample.Peaks;

            // fuer den Zugriff auf die Stellgroessen-Sammlung (Setpoints)
            DASampleSetpoints damSetpoints = ActiveSample.SampleSetpoints;
            darIntegrator = ActiveSample.ResultStructures.DARIntegrator.Item(ResultChannel);
            // A missing setpoint for this channel is created with Apply set, so the calculation
            // runs by default on channels without one.
            if (!damSetpoints.DAMPeakPercentOfTotal.Exists(SetpointChannel))
            {
                damPeakPercentOfTotal = damSetpoints.DAMPeakPercentOfTotal.Add(SetpointChannel);
                damPeakPercentOfTotal.Apply = true;
            }
            else
            {
                damPeakPercentOfTotal = damSetpoints.DAMPeakPercentOfTotal.Item(SetpointChannel);
            }
        }

        /// <summary>
        /// Resets the results.
        /// </summary>
        private void ResetResults()
        {
            damPeakPercentOfTotal.Succeeded = false;
            foreach (DataContainerPeak peak in peaks)
            {
                peak.PercentOfTotal = 0f;
            }
            darIntegrator.TotalArea = 0f;
        }

        /// <summary>
        /// Writes the results.
        /// </summary>
        private void WriteResults(bool success, float totalArea, PeakCollection<DataContainerPeak> peaksOfInterest)
        {
            damPeakPercentOfTotal.Succeeded = success;
            // runden 
            totalArea = (float)Math.Round(totalArea, 1);
            darIntegrator.TotalArea = totalArea;
            if (peaksOfInterest.Count > 0)
            {
                float roundedPercentSum = 0;
                int decs = damPeakPercentOfTotal.NumberOfDecimals;
                // All but the last peak are rounded to the configured decimals and summed.
                // Math.Round on doubles rounds half to even by default.
                for (int i = 0; i < peaksOfInterest.Count-1; i++)
                {
                    var peak = peaksOfInterest[i];
                    peak.PercentOfTotal = (float) Math.Round(peak.PercentOfTotal, decs);
                    roundedPercentSum += peak.PercentOfTotal;
                }
                // restitution to 100 %
                peaksOfInterest[peaksOfInterest.Count - 1].PercentOfTotal = (float) Math.Round(100 - roundedPercentSum, decs);
            }
        }

	}
}
