/*
 * Copies raw signals into the processed signals of target channels, following three fixed
 * source-to-target pairs: Channel1 to itself, Channel2 to itself, and Channel1 to ChannelPC. For
 * each pair the target channel is created if needed, takes the source's setpoints by reflection
 * when source and target differ, and has its processed signal, sample count, x axis and alignment
 * reset to the raw starting state. A target whose common setpoints show an applied and succeeded
 * analysis is left untouched.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using System;
    using System.Collections.Generic;
    using System.Reflection;
    using System.Runtime.InteropServices;
    using System.Diagnostics;
    using System.Globalization;

    ///<summary>
    ///Transformation VDT_CopyRaw2ProcessedNET
    ///</summary>
    [ComVisible(true), ProgId("VDT_CopyRaw2Processed"),
    Guid("28AE4E3D-ACDA-4597-8063-2FF678692C18")]
    public sealed class VDT_CopyRaw2Processed : BaseTransformation, ITransformDisp
    {
        #region Fields
        /// <summary>
        /// Source and target channel pairs, filled again on every TransformSample call.
        /// </summary>
        private readonly KeyValuePair<Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant, Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant>[] channelMapping =
           new KeyValuePair<DataContainer.DCEnum.ChannelIdConstant, DataContainer.DCEnum.ChannelIdConstant>[3];
        #endregion //Fields

        #region Methods
        #region Protected Methods (1) 
        protected override void TransformSample()
        {
            channelMapping[0] = new KeyValuePair<DataContainer.DCEnum.ChannelIdConstant, DataContainer.DCEnum.ChannelIdConstant>(DataContainer.DCEnum.ChannelIdConstant.Channel1, DataContainer.DCEnum.ChannelIdConstant.Channel1);
            channelMapping[1] = new KeyValuePair<Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant, Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant>(Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant.Channel2, Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant.Channel2);
            channelMapping[2] = new KeyValuePair<Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant, Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant>(Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant.Channel1, Agilent.Bioanalyzer.DataContainer.DCEnum.ChannelIdConstant.ChannelPC);
            Analysis.Types.Sample sample = this.ActiveSample;
            Bioanalyzer.DataContainer.DetectorChannelCollection detectorChannels = sample.DetectorChannels;
            for (int i = 0; i < channelMapping.Length; i++)
            {
                DataContainer.DCEnum.ChannelIdConstant from = channelMapping[i].Key;
                DataContainer.DCEnum.ChannelIdConstant to = channelMapping[i].Value;
                // Copy only into channels that were not analysed successfully before
                if (!sample.SampleSetpoints.DAMCommon.Exists(to) ||
                    !sample.SampleSetpoints.DAMCommon[to].Apply ||
                    !sample.SampleSetpoints.DAMCommon[to].Succeeded)
                {
                    // A pair whose source channel does not exist is skipped.
                    if (detectorChannels.Exists(from))
                    {
                        // The target channel is added so that its signal data can be written
                        // below.
                        if (!detectorChannels.Exists(to))
                        {
                            detectorChannels.Add(to);
                        }

                        DataContainer.SignalData sourceSignalData = detectorChannels[from].SignalData;
                        DataContainer.SignalData destSignalData = detectorChannels[to].SignalData;

                        // using reflection, copy values from signal data's setpoints
                        // from sourceSignalData into destSignalData

                        if (from != to)
                        {
                            // Copying is only needed between different channels; a channel mapped
                            // onto itself already holds its setpoints.
                            CopySetpoints(sourceSignalData, destSignalData);
                            // The channel id is set after the copy, because CopySetpoints would
                            // otherwise leave the source's id on the target if that property is
                            // writable.
                            destSignalData.ChannelId = channelMapping[i].Value;
                        }

                        // now all the setpoints are copied except the following
                        float[] rawSignal = sourceSignalData.RawSignal;
                        destSignalData.ProcessedSignal = rawSignal;
                        destSignalData.NumberOfSamples = rawSignal.Length;
                        // The x axis starts at 0 with the source's step, and the aligned values
                        // equal the raw ones, with bias 0 and scale 1, meaning no alignment.
                        destSignalData.XStart = 0.0F;
                        destSignalData.XStartAligned = destSignalData.XStart;
                        destSignalData.XStep = sourceSignalData.XStep;
                        destSignalData.XStepAligned = destSignalData.XStep;
                        destSignalData.AlignmentBias = 0.0F;
                        destSignalData.AlignmentScale = 1.0F;
                        // Minimum and maximum are reset to 0, not computed from the copied signal.
                        destSignalData.MinValue = 0.0F;
                        destSignalData.MaxValue = 0.0F;
                    }
                }
            }
        }

        /// <summary>
        /// Copies All values from 1 setpoint to another.
        /// </summary>
        /// <param name="sourceObject">Source object.</param>
        /// <param name="targetObject">Target object.</param>
        private static void CopySetpoints(object sourceObject, object targetObject)
        {
            // A null object on either side makes the copy a no-op.
            if (sourceObject == null || targetObject == null)
            {
                return;
            }

            // Properties are listed from the source's runtime type and matched by name on the
            // target, so the two objects need not share a type.
            foreach (PropertyInfo propertyInfo in sourceObject.GetType().GetProperties())
            {
                CopySetpoint(propertyInfo, sourceObject, targetObject);
            }
        }

        /// <summary>
        /// Copies the setpoint.
        /// </summary>
        /// <param name="propertyInfo">The property info.</param>
        /// <param name="sourceObject">Source object.</param>
        /// <param name="targetObject">Target object.</param>
        private static void CopySetpoint(PropertyInfo propertyInfo, object sourceObject, object targetObject)
        {
            // Source properties that cannot be read are skipped.
            if (!propertyInfo.CanRead)
            {
                return;
            }

            PropertyInfo targetInfo = targetObject.GetType().GetProperty(propertyInfo.Name);

            if (targetInfo != null)
            {
                // A read-only target property is skipped silently, while a property the target
                // lacks is reported through Trace.
                if (targetInfo.CanWrite)
                {
                    targetInfo.SetValue(targetObject, propertyInfo.GetValue(sourceObject, null), null);
                }
            }
            else
            {
                Trace.TraceError(String.Format(CultureInfo.InvariantCulture, "Property: {0} not found in {1}",
                                               propertyInfo.Name, targetObject.GetType().Name));
            }
        }
        #endregion
        #endregion //Methods
    }
}
