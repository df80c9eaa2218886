namespace Agilent.Bioanalyzer.Analysis
{
    using System;
    using System.Collections.Generic;
    using Agilent.Bioanalyzer.Analysis.Types;
    using Agilent.Bioanalyzer.DataContainer;
    using DCEnum = Agilent.Bioanalyzer.DataContainer.DCEnum;

    /// <summary>
    /// The class implements a signal.
    /// </summary>
    public class Signal
    {
        /// <summary>
        /// The underlying signal data.
        /// </summary>
        private readonly SignalData signalData;

        /// <summary>
        /// Initializes a new instance of the <see cref="Signal"/> class.
        /// </summary>
        /// <param name="signal">The signal that is based on.</param>
        public Signal(SignalData signal)
        {
            // The wrapper stores the reference, not a copy, so every setter below writes straight
            // into the shared signal data.
            this.signalData = signal;
        }

        /// <summary>
        /// Gets or sets the Alignment of the signal.
        /// </summary>
        public Alignment Alignment
        {
            get
            {
                // A new Alignment is built on each read, so changing the returned object's Bias or
                // Scale does not reach the signal; assign the property to store it.
                return new Alignment(this.signalData.AlignmentBias, this.signalData.AlignmentScale);
            }

            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value", "Alignment value can not be set to null");
                }

                // Bias and scale are written separately, so both must come from the same Alignment
                // value to stay consistent.
                this.signalData.AlignmentBias = value.Bias;
                this.signalData.AlignmentScale = value.Scale;
            }
        }

        /// <summary>
        /// Gets or sets the channel identifier constant.
        /// </summary>
        public DCEnum.ChannelIdConstant ChannelId
        {
            get
            {
                return this.signalData.ChannelId;
            }

            set
            {
                this.signalData.ChannelId = value;
            }
        }

        /// <summary>
        /// Gets or sets the statistical maximum Y-value in the signal.
        /// </summary>
        public float MaxValue
        {
            get
            {
                return this.signalData.MaxValue;
            }

            set
            {
                this.signalData.MaxValue = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum visible range x.
        /// </summary>
        public float MaxVisibleRangeX
        {
            get
            {
                return this.signalData.XMaxVisibleRange;
            }
            
            set
            {
                this.signalData.XMaxVisibleRange = value;
            }
        }

        /// <summary>
        /// Gets or sets the maximum visible range y.
        /// </summary>
        public float MaxVisibleRangeY
        {
            get
            {
                return this.signalData.YMaxVisibleRange;
            }

            set
            {
                this.signalData.YMaxVisibleRange = value;
            }
        }

        /// <summary>
        /// Gets or sets the statistical minimum Y-value in the signal.
        /// </summary>
        public float MinValue
        {
            get
            {
                return this.signalData.MinValue;
            }

            set
            {
                this.signalData.MinValue = value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum visible range x.
        /// </summary>
        public float MinVisibleRangeX
        {
            get
            {
                return this.signalData.XMinVisibleRange;
            }

            set
            {
                this.signalData.XMinVisibleRange = value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum visible range y.
        /// </summary>
        public float MinVisibleRangeY
        {
            get
            {
                return this.signalData.YMinVisibleRange;
            }

            set
            {
                this.signalData.YMinVisibleRange = value;
            }
        }

        /// <summary>
        /// Gets or sets the text name of a signal.
        /// </summary>
        public string Name
        {
            get
            {
                return this.signalData.Name;
            }

            set
            {
                this.signalData.Name = value;
            }
        }

        /// <summary>
        /// Gets or sets the processed signal values (the processed signal points).
        /// </summary>
        public SignalPointCollection ProcessedSignal
        {
            // Each read builds a fresh point collection from the stored Y values and the current
            // start and step settings, so edits to the returned collection are lost unless it is
            // assigned back.
            get
            {
                return this.CreateSignal(this.signalData.ProcessedSignal);
            }

            set
            {
                if (value == null)
                {
                    throw new ArgumentNullException("value");
                }

                // Only the Y values are kept; the X positions of the incoming points are discarded
                // and later rebuilt from StartX, StepX and their aligned counterparts.
                this.signalData.ProcessedSignal = value.YValues();
                // The sample count is kept in step with the stored values, so both must be updated
                // together.
                this.signalData.NumberOfSamples = value.Count;
            }
        }

        /// <summary>
        /// Read-only view of the raw values, built the same way as the processed signal.
        /// </summary>
        public SignalPointCollection RawSignal
        {
            get
            {
                return this.CreateSignal(this.signalData.RawSignal);
            }
        }

        /// <summary>
        /// Gets or sets the minimum value of the X-axis.
        /// </summary>
        public float StartX
        {
            get
            {
                return this.signalData.XStart;
            }

            set
            {
                this.signalData.XStart = value;
            }
        }

        /// <summary>
        /// Gets or sets the minimum value of the aligned X-axis.
        /// </summary>
        public float StartXAligned
        {
            get
            {
                return this.signalData.XStartAligned;
            }

            set
            {
                this.signalData.XStartAligned = value;
            }
        }

        /// <summary>
        /// Gets or sets the interval on the x-axis.
        /// </summary>
        public float StepX
        {
            get
            {
                return this.signalData.XStep;
            }

            set
            {
                this.signalData.XStep = value;
            }
        }

        /// <summary>
        /// Gets or sets the aligned interval on the x-axis.
        /// </summary>
        public float StepXAligned
        {
            get
            {
                return this.signalData.XStepAligned;
            }

            set
            {
                this.signalData.XStepAligned = value;
            }
        }

        /// <summary>
        /// Gets or sets the signal X unit constant.
        /// </summary>
        public DCEnum.UnitX UnitX
        {
            get
            {
                return this.signalData.UnitX;
            }

            set
            {
                this.signalData.UnitX = value;
            }
        }

        /// <summary>
        /// Gets or sets the signal unit y.
        /// </summary>
        public DCEnum.UnitY UnitY
        {
            get
            {
                return this.signalData.UnitY;
            }

            set
            {
                this.signalData.UnitY = value;
            }
        }

        /// <summary>
        /// Builds points from evenly spaced X positions. For example, start 10 and step 0.05 put
        /// the third value (i = 2) at X = 10.1. An empty value collection yields an empty
        /// collection.
        /// </summary>
        private SignalPointCollection CreateSignal(ICollection<float> values)
        {
            var signal = new SignalPointCollection();
            int i = 0;
            // The start and step values are read once before the loop, so every point uses the
            // same settings.
            float alignedStartX = this.StartXAligned;
            float alignedStepX = this.StepXAligned;
            float startX = this.StartX;
            float stepX = this.StepX;
            foreach (var value in values)
            {
                signal.Add(new SignalPoint(alignedStartX + (alignedStepX * i), startX + (stepX * i), value));
                i++;
            }

            return signal;
        }
    }
}
