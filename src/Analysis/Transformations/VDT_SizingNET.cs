/*
 * Assigns every peak of the active sample a fragment size from its aligned time, using the
 * sample's standard curve and the assay's separation length. Each run first marks sizing as failed
 * and sets all sizes to 0; only while the analysis is running are sizes computed and both success
 * flags set.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using System;
    using System.Runtime.InteropServices;
    using System.Runtime.InteropServices.ComTypes;
    using Agilent.Bioanalyzer.Analysis.Peaks;
    using Agilent.Bioanalyzer.DataContainer;

    using Agilent.Bioanalyzer.Analysis.Types;

    ///<summary>
    ///Transformation VDT_SizingNET
    ///</summary>
    [ComVisible(true), ProgId("VDT_SizingNET"),
    Guid("848919EF-8325-43fc-A70C-08684ED6E72D")]
    public sealed class VDT_SizingNET : BaseTransformation, ITransformDisp
    {
        #region Fields (5) 

        /// <summary>
        /// The data container sizing
        /// </summary>
        private DAMSizing damSizing;

        /// <summary>
        /// The data container result structure for sizing
        /// </summary>
        private DARSizing darSizing;

        /// <summary>
        /// The peaks
        /// </summary>
        private PeakCollection<DataContainerPeak> peaks;

        /// <summary>
        /// The separation length
        /// </summary>
        private float separationLength;

        /// <summary>
        /// The standard curve
        /// </summary>
        private StandardCurvePointCollection standardCurve;
        #endregion //Fields

        #region Methods
        #region Protected Methods (1) 

        /// <summary>
        /// ReadFromDC must run before ResetResults, which writes through damSizing, darSizing and
        /// peaks.
        /// </summary>
        protected override void TransformSample()
        {
            this.ReadFromDC();

            // reset results to default values
            this.ResetResults();

            // When the analysis is not running, the sample keeps the failed state and zero sizes
            // from ResetResults.
            if (!this.IsAnalysisRunning)
            {
                return;
            }

            this.CalculatePeakSizes();
            this.WriteSuccess();
        }
        #endregion
        #region Private Methods (3) 

        /// <summary>
        /// Calculates the peak sizes.
        /// </summary>
        private void CalculatePeakSizes()
        {
            // Sizes come from AlignedTime rather than raw time; a negative aligned time gives size
            // 0 instead of being passed to Calculate.
            Size sizeHelper = new Size(this.standardCurve, this.separationLength);

            foreach (DataContainerPeak peak in this.peaks)
            {
                peak.FragmentSize = peak.AlignedTime < 0 ? 0.0f : sizeHelper.Calculate(peak.AlignedTime);
            }
        }

        /// <summary>
        /// Initializes member variables
        /// </summary>
        private void ReadFromDC()
        {
            // The DAM entry is read with the indexer, while the DAR entry goes through ItemEnsure.
            this.damSizing = this.ActiveSample.SampleSetpoints.DAMSizing[this.SetpointChannel];

            this.darSizing = this.ActiveSample.ResultStructures.DARSizing.ItemEnsure(this.ResultChannel);

            this.separationLength = this.Assay.DAMAssayInfoMolecular.SeparationLength;
            this.peaks = this.ActiveSample.Peaks;
            this.standardCurve = this.ActiveSample.StandardCurve;
        }

        /// <summary>
        /// Resets the peak sizes.
        /// </summary>
        private void ResetPeakSizes()
        {
            foreach (DataContainerPeak peak in this.peaks)
            {
                peak.FragmentSize = 0.0f;
            }
        }
        
        /// <summary>
        /// Initializes member variables.
        /// </summary>
        private void ResetResults()
        {
            // Failure is written before sizes are cleared, so the flags stay false until
            // WriteSuccess.
            this.WriteFailure();
            this.ResetPeakSizes();
        }

        private void WriteFailure()
        {
            this.WriteResults(false);
        }

        /// <summary>
        /// Sets the DAM and DAR success flags together, so after each call they hold the same
        /// value.
        /// </summary>
        private void WriteResults(bool success)
        {
            this.damSizing.Succeeded = success;
            this.darSizing.Succeeded = success;
        }

        private void WriteSuccess()
        {
            this.WriteResults(true);
        }
        #endregion
        #endregion //Methods
    }
}
