/*
 * Shared driver for transformations called through COM. DoTransform sets a default result and
 * action, reports the instance to the static hook, and reads the chipset into the Chip, Assay,
 * channel, sample and ladder properties. It then calls TransformChip when no active sample was
 * found and TransformSample otherwise. Subclasses override those two methods and read the
 * properties filled in beforehand. Any exception is caught and turned into a formatted
 * errorMessage instead of escaping DoTransform.
 */
namespace Agilent.Bioanalyzer.Analysis.Transformations
{
    using System;
    using System.Drawing;
    using System.Runtime.InteropServices;
    using Agilent.Bioanalyzer.Analysis.Types;
    using Agilent.Bioanalyzer.DataContainer;
    using Agilent.Bioanalyzer.Diagnostics;
    using DCEnum = Agilent.Bioanalyzer.DataContainer.DCEnum;
    using Sample = Agilent.Bioanalyzer.Analysis.Types.Sample;
    using SampleCollection = Agilent.Bioanalyzer.Analysis.Types.SampleCollection;

    /// <summary>
    /// Base class of the transformation objects.
    /// </summary>
    public abstract class BaseTransformation
    {
        #region delegates
        /// <summary>
        /// Delegate notified with each transformation instance that runs a transformation.
        /// </summary>
        /// <param name="instance">The transformation instance.</param>
        public delegate void NewTransformationInstanceEvent(BaseTransformation instance);
      
        #endregion delegates

        /// <summary>
        /// Error code reported for exceptions that carry no own error code.
        /// </summary>
        private const int UnknownErrorCode = Flag.DefaultCode;

        /// <summary>
        /// The codesite trace object.
        /// </summary>
        private static readonly CodesiteTrace codesiteTrace = new CodesiteTrace("Analysis.Transformations", Color.LimeGreen);
        /// <summary>
        /// Static, so one hook is shared by every transformation instance in the process.
        /// </summary>
        private static NewTransformationInstanceEvent newTransformationInstanceEvent;
       
        public static NewTransformationInstanceEvent NewTransformationInstance
        {
            get
            {
                return newTransformationInstanceEvent;
            }

            // Assignment replaces any earlier delegate rather than combining with it; setting the
            // same delegate again does nothing.
            set
            {
                if (newTransformationInstanceEvent == value)
                {
                    return;
                }

                newTransformationInstanceEvent = value;
            }
        }

        /// <summary>
        /// Gets the trace container.
        /// </summary>
        public static CodesiteTrace Trace
        {
            get
            {
                return codesiteTrace;
            }
        }

        /// <summary>
        /// Gets the collection of samples.
        /// </summary>
        public SampleCollection Samples { get; private set; }

        /// <summary>
        /// True when FileResults.SampleKey matched no sample, in which case DoTransform treats the
        /// run as a whole-chip analysis.
        /// </summary>
        public bool IsChipAnalysis
        {
            get
            {
                return this.ActiveSample == null;
            }
        }

        /// <summary>
        /// Builds a new collection on every read, keeping the order of Samples; adding to or
        /// removing from it leaves Samples unchanged.
        /// </summary>
        public SampleCollection Ladders
        {
            get
            {
                var ladders = new SampleCollection();
                foreach (var sample in Samples)
                {
                    if (sample.IsLadder)
                    {
                        ladders.Add(sample);
                    }
                }

                return ladders;
            }
        }

        /// <summary>
        /// Yields true when the sample collection is empty.
        /// </summary>
        public bool AllSamplesAreAcquired
        {
            get
            {
                foreach (var sample in Samples)
                {
                    if (!sample.IsAcquired)
                    {
                        return false;
                    }
                }

                return true;
            }
        }

        /// <summary>
        /// After a successful ExtractDataFromChipset this is never null and is always a ladder.
        /// </summary>
        public Sample ReferenceLadder { get; private set; }

        public Sample ActiveSample { get; private set; }

        public DCEnum.ChannelIdConstant SetpointChannel { get; private set; }

        public DCEnum.ChannelIdConstant ResultChannel { get; private set; }

        public DAAssaySetpoints Assay { get; private set; }

        public Chip Chip { get; private set; }

        public bool IsAnalysisRunning
        {
            get
            {
                // Reads through Assay, so ExtractDataFromChipset must have run first.
                return this.Assay.DAMAssayInfoMolecular.AnalysisOn;
            }
        }

        public bool IsAcquiring
        {
            get
            {
                return this.Chip.DataStatus.Description == DCEnum.DescriptionConstant.itDATA_STATUS_ACQUIRING;
            }
        }

        public bool IsAbortedRun
        {
            get
            {
                return this.Chip.DataStatus.Description == DCEnum.DescriptionConstant.itDATA_STATUS_ABORTED;
            }
        }

        /// <summary>
        /// Runs the transformation on the given chip set.
        /// </summary>
        /// <param name="chipset">Chip set data.</param>
        /// <param name="action">The transformation action.</param>
        /// <param name="result">The transformation result.</param>
        /// <param name="errorMessage">Error Message.</param>
        [ComVisible(true)]
        public virtual void DoTransform(ref object chipset, ref DTAction action, ref DTResult result, ref string errorMessage)
        {
            
            // The defaults are set before the try, so they are what the caller gets back even when
            // extraction or the transform fails.
            result = DTResult.DTDeliver;
            action = DTAction.DTLoop;

            
            try
            {
                // The hook runs before extraction, so the instance's properties still hold the
                // previous run's values, or null on a first run.
                if (NewTransformationInstance != null)
                {
                    NewTransformationInstance(this);
                }

                // Samples, ActiveSample and ReferenceLadder are all filled again on every call.
                this.ExtractDataFromChipset(chipset);
               
                if (this.IsChipAnalysis)
                {
                    this.TransformChip();
                }
                else
                {
                    this.TransformSample();
                }
            }
            catch (AnalysisException ex)
            {
                // An AnalysisException carries its own code, while every other exception is
                // reported with UnknownErrorCode; neither is rethrown.
                SetTransformationError(ex.Message, ex.ErrorCode, ref errorMessage);
            }
            catch (Exception e)
            {
                SetTransformationError(e.Message, UnknownErrorCode, ref errorMessage);
            }
        }

        /// <summary>
        /// The sample.
        /// </summary>
        /// <param name="key">
        /// The sample key.
        /// </param>
        /// <returns>
        /// The <see cref="Sample"/>.
        /// </returns>
        public Sample Sample(int key)
        {
            // Linear search that returns the first sample whose Key matches, or null if none does.
            foreach (var sample in this.Samples)
            {
                if (sample.Key == key)
                {
                    return sample;
                }
            }

            return null;
        }

        /// <summary>
        /// The sample.
        /// </summary>
        /// <param name="key">
        /// The sample key.
        /// </param>
        /// <returns>
        /// The <see cref="Sample"/>.
        /// </returns>
        public Sample Sample(string key)
        {
            // The key text is parsed with Helper.InvariantProvider; text that is not an integer
            // makes Convert.ToInt32 throw.
            return this.Sample(Convert.ToInt32(key, Helper.InvariantProvider));
        }

        /// <summary>
        /// The sample at.
        /// </summary>
        /// <param name="position">
        /// The position.
        /// </param>
        /// <returns>
        /// The <see cref="Sample"/>.
        /// </returns>
        public Sample SampleAt(int position)
        {
            return this.Samples[position];
        }

        /// <summary>
        /// Each sample is flagged with its own setpoint and result channels.
        /// </summary>
        public void FlagAllSamples(Flag flag, DCEnum.SeverityConstant severity, bool persistent)
        {
            foreach (var sample in this.Samples)
            {
                sample.Errors.AddFlag(flag, severity, persistent, sample.SetpointChannel, sample.ResultChannel);
            }
        }

        public void FlagAllSamplesAsError(Flag flag, bool persistent)
        {
            this.FlagAllSamples(flag, DCEnum.SeverityConstant.Severity_Error, persistent);
        }

        /// <summary>
        /// Shorthand for an error flag that is not persistent.
        /// </summary>
        public void FlagAllSamplesAsError(Flag flag)
        {
            this.FlagAllSamplesAsError(flag, false);
        }

        /// <summary>
        /// The transform chip.
        /// </summary>
        protected virtual void TransformChip()
        {
            // The default only writes a warning, and DoTransform still hands back the DTDeliver
            // result.
            Trace.TraceWarning("The TransformChip function is not being overridden.");
        }

        /// <summary>
        /// The transform sample.
        /// </summary>
        protected virtual void TransformSample()
        {
            Trace.TraceWarning("The TransformSample function is not being overridden.");
        }

        private static void SetTransformationError(string message, int errorCode, ref string errorMessage)
        {
            // For code 5 and message 'bad' this gives Msg=[ID=5, Description='bad'], formatted
            // with the invariant culture.
            errorMessage = string.Format(System.Globalization.CultureInfo.InvariantCulture, "Msg=[ID={0}, Description='{1}']", errorCode, message);
        }

        /// <summary>
        /// The extract data from chipset.
        /// </summary>
        /// <param name="chipSet">
        /// The chip set.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// </exception>
        /// <exception cref="AnalysisException">
        /// </exception>
        private void ExtractDataFromChipset(object chipSet)
        {
            if (chipSet == null)
            {
                throw new ArgumentNullException("chipSet");
            }

            // Only the first chip and that chip's first file are read; any further chips or files
            // in the chipset are ignored.
            var chipset = Chipset.Create(chipSet);

            this.Chip = chipset.Chips.First();

            if (this.Chip == null)
            {
                throw new AnalysisException("this.chip");
            }

            var file = this.Chip.Files.First();

            if (file == null)
            {
                throw new AnalysisException("this.file");
            }

            this.Assay = this.Chip.AssayBody.DAAssaySetpoints;

            // The active channels from the file's results are copied onto each sample below.
            this.SetpointChannel = file.FileResults.ActiveSetpointChannel;
            this.ResultChannel = file.FileResults.ActiveResultChannel;

            this.Samples = new SampleCollection();
            foreach (var sample in file.Samples)
            {
                // Each sample gets a Ladder built from the file's full sample list, that sample
                // and the assay's molecular info.
                var ladder = new Ladder(file.Samples, sample, this.Assay.DAMAssayInfoMolecular);
                this.Samples.Add(new Sample(sample, ladder, this.Assay.DAMAssayInfoMolecular.UseTimeCorrectedAreas) { SetpointChannel = this.SetpointChannel, ResultChannel = this.ResultChannel });
            }

            // A SampleKey that matches no sample leaves ActiveSample null, which switches
            // DoTransform to chip analysis.
            this.ActiveSample = this.Sample(file.FileResults.SampleKey);
            // A ladder key that matches no sample is reported like a reference ladder that is no
            // ladder.
            this.ReferenceLadder = this.Sample(this.Assay.DAMAssayInfoMolecular.LadderKey);
            
            // This check runs after Samples and ActiveSample are set, so a run that fails it still
            // leaves those filled.
            if (this.ReferenceLadder == null || !this.ReferenceLadder.IsLadder)
            {
                throw new AnalysisException(Flag.ReferenceLadderIsNotALadder);
            }
        }
    }
}
