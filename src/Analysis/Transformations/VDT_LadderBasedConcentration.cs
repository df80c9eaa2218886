/*
 * Sets a sample's total concentration at most once. It returns early when the concentration
 * setpoint already reports success, before clearing anything, so earlier results survive.
 * Otherwise it clears the results and, if analysis is running and the setpoint applies, computes
 * the value. A ladder gets the assay ladder concentration. Any other sample gets the sum of its
 * user peaks' concentrations, each scaled against the reference ladder's total area and stored on
 * its peak. The setpoint and result Succeeded flags are then set together.
 */
using System;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer;
using Agilent.Bioanalyzer.Analysis;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.AlignPoints;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    [Guid ("58DA1B8D-5DF9-4144-AED7-4251F0EAB8D9")]
    [ProgId ("VDT_LadderBasedConcentration")]
    [ComVisible (true)]
    public sealed class VDT_LadderBasedConcentration : BaseTransformation, ITransformDisp
    {
        #region Transformation Protocol

        protected override void TransformSample ()
        {
            if (GetSucceeded ()) return;

            ClearResults ();

            if (!IsAnalysisRunning) return;

            if (!GetApply ()) return;

            float totalConc = 0;
            if (ActiveSample.IsLadder)
            {
                totalConc = Assay.DAMAssayInfoMolecular.LadderConcentration;
            }
            else
            {
                // This branch only runs for non-ladder samples, so false is passed.
                PeakCollection<DataContainerPeak> peaks = ActiveSample.Peaks.FindUserPeaks(ActiveSample.IsLadder);
                foreach (DataContainerPeak peak in peaks)
                {
                    peak.Concentration = Concentration.Calculate(peak.Area, Assay.DAMAssayInfoMolecular.LadderConcentration, ReferenceLadder.TotalArea);
                    totalConc += peak.Concentration;
                }
            }
            // The total is written even when no user peaks exist; it is then 0.
            GetConcentrationResultsChannel ().TotalConcentration = totalConc;

            SetSucceeded (true);
        }

        private bool GetSucceeded ()
        {
            return GetConcentrationSetpointsChannel().Succeeded;
        }

        private void ClearResults ()
        {
            GetConcentrationResultsChannel ().TotalConcentration = 0;
            GetConcentrationResultsChannel ().Succeeded = false;
        }

        private bool GetApply ()
        {
            return GetConcentrationSetpointsChannel().Apply;
        }

        private void SetSucceeded (bool succeeded)
        {
            GetConcentrationSetpointsChannel().Succeeded = succeeded;
            GetConcentrationResultsChannel().Succeeded = succeeded;
        }
        
        /// <summary>
        /// Both channel getters look up their channel again on every call and keep no reference.
        /// </summary>
        private DAMConcentration GetConcentrationSetpointsChannel ()
        {
            return ActiveSample.SampleSetpoints.DAMConcentration.ItemEnsure(SetpointChannel);
        }

        private DARConcentration GetConcentrationResultsChannel ()
        {
            return ActiveSample.ResultStructures.DARConcentration.ItemEnsure (ResultChannel);
        }
        #endregion
    }
}
