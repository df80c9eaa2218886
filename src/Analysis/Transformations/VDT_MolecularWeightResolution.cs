/*
 * For a sample whose sizing setpoint exists and succeeded, computes a size resolution and a
 * molecular weight resolution for each pair of neighbouring peaks. Ladders use only their
 * ladder-type peaks. Each pair's values are stored on the earlier peak, so the last peak in the
 * collection gets none.
 */
using System;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer;
using Agilent.Bioanalyzer.Analysis;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types.Collections;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    [Guid("0FFB9907-B91A-403c-BC30-2ECE6EDD48C2")]
    [ProgId("VDT_MolecularWeightResolution")]
    [ComVisible(true)]
    public sealed class VDT_MolecularWeightResolution : BaseTransformation, ITransformDisp
    {
        /// <summary>
        /// Default resolution of 0.8, used as the numerator in CalculateResolution.
        /// </summary>
        float resolution = 0.8f;
        /// <summary>
        /// The resolution used for the molecular weight calculation
        /// </summary>
        public float Resolution
        {
            get { return resolution; }
            set { resolution = value; }
        }
        protected override void TransformSample()
        {
            if (!IsAnalysisRunning)
                return;
            // if sizing failed, then return without doing anything
            if (!ActiveSample.SampleSetpoints.DAMSizing.Exists(SetpointChannel)) return;
            // Sizing must have succeeded, because CalculateResolution reads each peak's
            // FragmentSize.
            if (!ActiveSample.SampleSetpoints.DAMSizing.ItemEnsure(SetpointChannel).Succeeded) return;
            PeakCollection<DataContainerPeak> peaks;
            if (ActiveSample.IsLadder)
                peaks = ActiveSample.Peaks.AllOfType(PeakType.Ladder);
            else
                peaks = ActiveSample.Peaks;

            // With n peaks there are n-1 pairs, so zero or one peak yields nothing.
            for (int i = 0; i < peaks.Count - 1; ++i)
            {
                this.CalculateResolution(peaks[i], peaks[i + 1]);
            }

        }

        /// <summary>
        /// Worked example: areas 10 and 6 with heights 5 and 3 give widths of 2 and 2, combined 4.
        /// Times 40 and 42 give a distance of 2, and sizes 100 and 200 give a distance of 100 with
        /// an average of 150. SizeResolution is 1.2533141*2/400, about 0.006267. Then 0.8 divided
        /// by that is about 127.7, and 100*127.7/150 gives about 85.1.
        /// </summary>
        private void CalculateResolution(DataContainerPeak peak1, DataContainerPeak peak2)
        {
            //first calculate the size resolution
            float sigma1 = peak1.NotTimeCorrectedArea / peak1.Height;
            float sigma2 = peak2.NotTimeCorrectedArea / peak2.Height;
            float combinedSigma = sigma1 + sigma2;
            float peaktime1 = peak1.RawTime;
            float peaktime2 = peak2.RawTime;
            float peaktimeDistance = peaktime2 - peaktime1;
            float size1 = peak1.FragmentSize;
            float size2 = peak2.FragmentSize;
            // The size distance is absolute, but the time distance keeps the sign given by the
            // peak order.
            float sizeDistance = Math.Abs(size2 - size1);
            float averageSize = (size1+size2)/2.0f;
            peak1.SizeResolution = 1.2533141f * peaktimeDistance / (sizeDistance * combinedSigma);
            float msDistance = Resolution/peak1.SizeResolution;
            peak1.MolecularWeightResolution = (100 * msDistance)/averageSize;
        }
    }
}
