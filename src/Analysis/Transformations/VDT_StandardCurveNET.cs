using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer.Analysis.Mathematical;
using Agilent.Bioanalyzer.Analysis.Peaks;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.BaseTypes;
using Agilent.Bioanalyzer.Common;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Agilent.Bioanalyzer.LoggingTrace;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    [ComVisible(true)]
    [Guid("E9BC242D-9A50-41eb-BA99-5544B2491A64")]
    [ProgId("VDT_StandardCurveNET")]
    [ComDefaultInterface(typeof(ITransformDisp))]
    public class VDT_StandardCurveNET : BaseTransformation, ITransformDisp
    {
        private DAMStandardCurve damStandardCurve;

        private DAMSizing damSizing;
        private DARStandardCurve darStandardCurve;
        private DARSizing darSizing;

        private const float DefaultOffset = 0;
        private const float DefaultSlope = 1;
        private const float DefaultMeanSquareError = 0; // MSE - сумма квадратов остатков – оценка неопределенности предсказываемого значения 

        /// <summary>
        /// The log-linear fit is computed and stored only for the reference ladder sample, and only
        /// when the sizing setpoint asks for it.
        /// </summary>
        private bool DoLogLinearFit { get { return ActiveSample == ReferenceLadder && damSizing.StandardCurveFit == StandardCurveFitConstant.damscLogLinear; } }

        #region BaseTransformation members

        /// <summary>
		/// Main part of transformation.
		/// </summary>
		protected override void TransformSample()
        {
            if (!ReadFromDC()) return;
            // A curve already marked succeeded is left untouched, so rerunning the transform does
            // not rebuild it.
            if (damStandardCurve.Succeeded) return;

            // Old results are cleared before the cancel and Apply checks, so a cancelled or
            // disabled run leaves no stale ladder peaks behind.
            ResetResults();

            // Execute transform

            // Check whether we should cancel analysis.
            if (!IsAnalysisRunning) return;

            // Check whether standard curve calculation is necessary:
            if (!damStandardCurve.Apply) return;

            // Check whether standard curve calculation is possible:
            StandardCurvePointCollection standardCurve = CalcStandardCurve();

            // Finalize the sample with the calculated standard curve
            double linFitOffset = DefaultOffset;
            double linFitSlope = DefaultSlope;
            double linFitMeanSquareError = DefaultMeanSquareError;

            // For any other sample the default offset 0, slope 1 and error 0 are passed on, and
            // WriteResults ignores them.
            if (DoLogLinearFit)
            {
                CalcLogLinearFit(standardCurve, out linFitOffset, out linFitSlope, out linFitMeanSquareError);
            }
            WriteResults(standardCurve, linFitOffset, linFitSlope, linFitMeanSquareError);
        }

        #endregion

        /// <summary>
        /// Calculates linear fit (time to size) coeficients.
        /// </summary>
        /// <param name="standardCurve">Ladder points</param>
        /// <param name="offset">Fit line начало координат</param>
        /// <param name="slope">Fit line наклон</param>
        /// <param name="meanSquareError">Коэффициент MSE - сумма квадратов остатков – оценка неопределенности предсказываемого значения</param>
        private void CalcLogLinearFit(ICollection<StandardCurvePoint> standardCurve, out double offset, out double slope, out double meanSquareError)
        {
            offset = DefaultOffset;
            slope = DefaultSlope;
            meanSquareError = DefaultMeanSquareError;
            // With no ladder peaks the defaults stay and LinearFit is never called on empty
            // arrays.
            if (standardCurve.Count == 0) return;
            
            float separationLength = Assay.DAMAssayInfoMolecular.SeparationLength;
            float[] mobilityData = new float[standardCurve.Count];
            float[] sizeData = new float[standardCurve.Count];
            int index = 0;

            foreach (StandardCurvePoint point in standardCurve)
            {
                // A zero migration time would make the mobility undefined, so it is replaced by
                // the largest float instead.
                mobilityData[index] = (point.Time == 0)
                    ? Single.MaxValue
                    : Functions.Mobility(separationLength, point.Time);
                // Log of zero is negative infinity, so a zero size is clamped to the smallest
                // float instead.
                sizeData[index] = (point.Size == 0)
                    ? Single.MinValue
                    : (float)Math.Log(point.Size);
                index++;
            }

            double siga, sigb, rss, q;
            Functions.LinearFit(mobilityData, sizeData, out offset, out slope, out siga, out sigb, out rss, out q);
            // The stored error is the residual sum of squares (chi2 of LinearFit) divided by the
            // point count. For example rss 0.02 over 10 peaks gives 0.002.
            meanSquareError = rss / standardCurve.Count;
        }

        private StandardCurvePointCollection CalcStandardCurve()
        {
            // The curve is every peak of the active sample's ladder, taken without any filtering
            // here.
            return new StandardCurvePointCollection(ActiveSample.Ladder.Peaks);
        }

        /// <summary>
        /// Read necessary parameters from DC
        /// </summary>
        /// <returns>False if cannot access to DC</returns>
        private bool ReadFromDC()
        {
            // read peaks from active sample, write standard curve to reference ladder
            damStandardCurve = ActiveSample.SampleSetpoints.DAMStandardCurve.Item(SetpointChannel);
            damSizing = ActiveSample.SampleSetpoints.DAMSizing.Item(SetpointChannel);
            darStandardCurve = ActiveSample.ResultStructures.DARStandardCurve.ItemEnsure(ResultChannel);
            darSizing = ActiveSample.ResultStructures.DARSizing.ItemEnsure(ResultChannel);
            return true;
        }

        /// <summary>
        /// Reset DC records Succeeded flags and delete previous results.
        /// </summary>
        private void ResetResults()
        {
            damStandardCurve.Succeeded = false;
            darStandardCurve.Succeeded = false;
            darStandardCurve.LadderPeaks.DeleteAll();

            if (DoLogLinearFit)
            {
                darSizing.Succeeded = false;
                darSizing.Intercept = DefaultOffset;
                darSizing.Slope = DefaultSlope;
                darSizing.MeanSquareError = DefaultMeanSquareError;
            }
        }

        /// <summary>
        /// Write results to DC.
        /// </summary>
        /// <param name="standardCurve"></param>
        /// <param name="linFitOffset"></param>
        /// <param name="linFitSlope"></param>
        /// <param name="linFitMeanSquareError"></param>
        private void WriteResults(IEnumerable<StandardCurvePoint> standardCurve, double linFitOffset, double linFitSlope, double linFitMeanSquareError)
        {
            int number = -1;
            foreach (StandardCurvePoint point in standardCurve)
            {
                // Peak keys are the invariant-culture strings "0", "1", "2" and so on, in the
                // order the curve enumerates them.
                LadderPeak dcLadderPeak = darStandardCurve.LadderPeaks.Add((++number).ToString(System.Globalization.CultureInfo.InvariantCulture));
                dcLadderPeak.Area = point.Area;
                dcLadderPeak.FragmentSize = point.Size;
                dcLadderPeak.MigrationTime = point.Time;
            }

            // Both flags are set even when the curve is empty.
            damStandardCurve.Succeeded = true;
            darStandardCurve.Succeeded = true;

            if (DoLogLinearFit)
            {
                darSizing.Intercept = (float)linFitOffset;
                darSizing.Slope = (float)linFitSlope;
                darSizing.MeanSquareError = (float)linFitMeanSquareError;
                // Succeeded is set last, after the fit values are written.
                darSizing.Succeeded = true;
            }
        }
    }
}
