/*
 * Computes the RNA integrity number from the sample's signal, baseline and fragment region
 * endpoints, checks for anomalies, and writes the number, the anomaly flags and a display string
 * into the global RIN result. It acts only when both the setpoint channel and the result channel
 * are the transformation channel. TransformSample reads the signal, the setpoints and prior
 * results, then writes a failed, empty result before the running check, so a stopped analysis
 * leaves "N/A" rather than an old value. When running, RnaIntegrity produces the RIN and the
 * anomaly list, and WriteResults replaces the reset values.
 */
using System;
using System.Collections.Generic;
using System.Globalization;
using System.Runtime.InteropServices;
using Agilent.Bioanalyzer.Analysis.Fragments.Integrity;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.DataContainer;
using Agilent.Bioanalyzer.DataContainer.DCEnum;
using Sample = Agilent.Bioanalyzer.Analysis.Types.Sample;

namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    /// <summary>
    /// Berechnet den RIN auf grundlage der Messdaten und errechneten Werten
    /// </summary>
    [ComVisible(true)]
    [ProgId("VDT_RINNET")]
    [Guid("4777EBA6-FDAC-4926-A7D5-4B00D2047E43")]
    public sealed class VDT_RINNET : BaseTransformation, ITransformDisp
    {
        /// <summary>
        /// Both constants share the same value, and both must match the current channels for the
        /// transformation to act.
        /// </summary>
        private const ChannelIdConstant VDT_RINNET_SETPOINT_CHANNELID = ChannelIdConstant.reTransformation;
        private const ChannelIdConstant VDT_RINNET_CHANNELID = ChannelIdConstant.reTransformation;

        private AnomalyThresholds anomalyThresholds;
        private AnomalyThresholds anomalyThresholdsDefaults;
        private Baseline baseline;
        private float currentTotalRNAConcentration;
        private DAMRIN damRIN;
        private DARRIN darRIN;
        private float[] regionBounds;
        private string rinSupplement;
        private bool showDecimalRIN;
        private Signal signal;
        private float totalRNAConcentrationMinimum;

        protected override void TransformSample()
        {
			if ( SetpointChannel != VDT_RINNET_SETPOINT_CHANNELID || ResultChannel != VDT_RINNET_CHANNELID)
			{
				return;
			}

            // ReadFromDc must come first: ResetResults goes through WriteResults, which uses
            // damRIN, darRIN, showDecimalRIN and rinSupplement loaded here.
            ReadFromDc();
            ResetResults();
            if (!IsAnalysisRunning) { return; }

            // The using block disposes the integrity calculator after the RIN and the anomalies
            // have been taken from it.
            using (var rnaIntegrity = new RnaIntegrity(signal,
                                                      baseline,
                                                      regionBounds))
            {
                float rin = rnaIntegrity.RIN();
                var anomalies = rnaIntegrity.Anomalies(anomalyThresholds, totalRNAConcentrationMinimum, currentTotalRNAConcentration);
                WriteResults(true, rin, anomalies);
            }
        }

        private void ReadFromDc()
        {
            ReadSignalAndBaselineFromDc();
            ReadRINSetpointsFromDc();
            ReadResultsFromDc();
        }

        private void ReadResultsFromDc()
        {
            // Total concentration and region endpoints come from the transformation channel, but
            // the RIN result lives on the global channel and is created there if absent.
            currentTotalRNAConcentration = ActiveSample.ResultStructures.DARConcentration.Item(VDT_RINNET_CHANNELID).TotalConcentration;
            regionBounds = ActiveSample.ResultStructures.DARFragment.Item(VDT_RINNET_CHANNELID).RegionEndpoints;
            darRIN = ActiveSample.ResultStructures.DARRIN.ItemEnsure(ChannelIdConstant.reGlobal);
        }

        private void ReadRINSetpointsFromDc()
        {
            damRIN = ActiveSample.SampleSetpoints.DAMRIN.Item(ChannelIdConstant.reGlobal);
            // The global setpoint holds the values in use, while the transformation-channel
            // setpoint serves as the reference for detecting changed anomaly thresholds.
            DAMRIN defaultDamRIN = ActiveSample.SampleSetpoints.DAMRIN.Item(VDT_RINNET_SETPOINT_CHANNELID);
            anomalyThresholds = new AnomalyThresholds(damRIN);
            anomalyThresholdsDefaults = new AnomalyThresholds(defaultDamRIN);

            DataContainer.Version version = damRIN.Version;
            string major = Enum.GetName(typeof(MajorConstant), version.Major);
            // Minor and revision are padded to two digits: minor 3 and revision 12 give "03" and
            // "12", so the supplement reads "<major name>.03.12".
            string minor = (version.Minor >= 10) ? version.Minor.ToString(Helper.InvariantProvider) : string.Format(CultureInfo.InvariantCulture, "0{0}", version.Minor.ToString(Helper.InvariantProvider));
            string revision = (version.Revision >= 10) ? version.Revision.ToString(Helper.InvariantProvider) : string.Format(CultureInfo.InvariantCulture, "0{0}", version.Revision.ToString(Helper.InvariantProvider));

            rinSupplement = string.Format(CultureInfo.InvariantCulture, "{0}.{1}.{2}", major, minor, revision);
            // The static object.Equals returns false if either side is null and otherwise calls
            // AnomalyThresholds.Equals. Any difference from the reference thresholds appends a
            // note to the supplement.
            if (!Equals(anomalyThresholds, anomalyThresholdsDefaults))
            {
                rinSupplement += ", Anomaly Threshold(s) manually adapted";
            }

            showDecimalRIN = damRIN.DecimalRIN;
            totalRNAConcentrationMinimum = damRIN.ThresholdPrerequisiteConcentration;
        }

        private void ReadSignalAndBaselineFromDc()
        {
            signal = ActiveSample.Signal;
            baseline = ActiveSample.Baseline;
        }

        private void ResetResults()
        {
            WriteResults(false, 0f, new AnomalyCollection());
        }

        /// <summary>
        /// Writes the results into the corresponding fields in the DataContainer
        /// </summary>
        /// <param name="success">if set to <c>true</c> if the transformation was successful.</param>
        /// <param name="rin">The RIN value calculated only if <paramref name="success"/> is <c>true</c>. If not, the value is not used and <c>0</c> is written to the Datacontainer.</param>
        /// <param name="anomalies">Anomalies that ocoured.</param>
        /// <exception cref="System.ArgumentNullException">Null was passed to the anomalies input parameter</exception>
        private void WriteResults(bool success, float rin, IEnumerable<Anomaly> anomalies)
        {
            if (anomalies == null)
                throw new ArgumentNullException("anomalies");

            damRIN.Succeeded = success;
            darRIN.Succeeded = success;

            // All anomaly flags are cleared first, so that only anomalies passed in this call set
            // them. Each anomaly then writes its own result into darRIN.
            darRIN.FoundAnomaly5SRegion = false;
            darRIN.FoundAnomalyBaseline = false;
            darRIN.FoundAnomalyFastRegion = false;
            darRIN.FoundAnomalyInterRegion = false;
            darRIN.FoundAnomalyPostRegion = false;
            darRIN.FoundAnomalyPrecursorRegion = false;
            darRIN.FoundAnomalyPreRegion = false;
            darRIN.FoundAnomalyRibosomalRatio = false;
            darRIN.FoundAnomalyUnseen = false;

            bool containsCriticalAnomaly = false;
            foreach (Anomaly anomaly in anomalies)
            {
                anomaly.WriteResultInto(darRIN);

                Sample sample = ActiveSample;
                // write anomalies to data container
                if (anomaly.IsCritical)
                {
                    sample.Errors.AddError(new Flag(Flag.RINAnomaly, anomaly.Description), ChannelIdConstant.reGlobal, ChannelIdConstant.reGlobal, false);
                    containsCriticalAnomaly = true;
                }
                else
                {
                    sample.Errors.AddWarning(new Flag(Flag.RINAnomaly, anomaly.Description), ChannelIdConstant.reGlobal, ChannelIdConstant.reGlobal, false);
                }
            }

            // A critical anomaly or a NaN result forces the stored RIN to 0.
            if (containsCriticalAnomaly || float.IsNaN(rin))
            {
                rin = 0f;
            }
            darRIN.RIN = rin;

            string resultText = "N/A";
            // The text stays "N/A" unless the run succeeded and the RIN is at least 1, which also
            // covers the zeroed cases. With decimals enabled, 7.36 shows as "7.4". Otherwise
            // Math.Round rounds half to even, so 6.5 shows as "6".
            if (success && rin >= 1)
            {
                resultText = showDecimalRIN ? Math.Round(rin, 1).ToString(Helper.InvariantProvider) : Math.Round(rin).ToString(Helper.InvariantProvider);
            }
            // The supplement is appended after three spaces in every case, for example "7
            // (<supplement>)".
            resultText += string.Format(CultureInfo.InvariantCulture, "   ({0})", rinSupplement);
            darRIN.ResultString = resultText;
        }
    }
}
