using System;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    /// <summary>
    /// The <c>AnomalyThresholds</c> class implements the
    /// <see cref="IAnomalyThresholds" /> interface using a
    /// <see cref="DAMRIN" /> instance as a data source. This
    /// instance is hold as <see langword="private" /> instance
    /// member variable and used for all calculations. The
    /// constructor ensures that the data source is not
    /// <see langword="null" />.
    /// </summary>
    public class AnomalyThresholds : IAnomalyThresholds
    {
        /// <summary>
        /// Never null after construction; each threshold property reads it on every access, so
        /// later changes to it show through.
        /// </summary>
        private readonly DAMRIN damRIN;

        /// <summary>
        /// Creates a new instance of the <c>AnomalyThresholds</c> class.
        /// </summary>
        /// <param name="damRIN">
        /// A <c>DAMRIN</c> instance. Must not be <see langword="null" />.
        /// </param>
        /// <exception cref="ArgumentNullException">
        /// If <see paramref="damRIN" /> is <see langword="null" />.
        /// </exception>
        public AnomalyThresholds(DAMRIN damRIN)
        {
            if (damRIN == null)
            {
                throw new ArgumentNullException("damRIN");
            }

            this.damRIN = damRIN;
        }
        
        /// <summary>
        /// AnomalyCollection compares each network score with the matching threshold here; only a
        /// score strictly above it raises the anomaly.
        /// </summary>
        public float Region5S
        {
            get { return damRIN.ThresholdAnomaly5SRegion; }
        }

        public float Baseline
        {
            get { return damRIN.ThresholdAnomalyBaseline; }
        }

        public float FastRegion
        {
            get { return damRIN.ThresholdAnomalyFastRegion; }
        }

        public float InterRegion
        {
            get { return damRIN.ThresholdAnomalyInterRegion; }
        }

        public float PostRegion
        {
            get { return damRIN.ThresholdAnomalyPostRegion; }
        }

        public float PrecursorRegion
        {
            get { return damRIN.ThresholdAnomalyPrecursorRegion; }
        }

        public float PreRegion
        {
            get { return damRIN.ThresholdAnomalyPreRegion; }
        }

        public float RibosomalRatio
        {
            get { return damRIN.ThresholdAnomalyRibosomalRatio; }
        }

        public float Unseen
        {
            get { return damRIN.ThresholdAnomalyUnseen; }
        }

        /// <summary>
        /// Performs an implementation-dependent test to determine whether the specified
        /// object and this one are equal.
        /// </summary>
        /// <remarks>
        /// If the specified object is not null and can be cast to an instance of the type of
        /// the current instance, the <see cref="Equals(object)" /> method compares the
        /// properties of the two objects. If they all are equal, the method returns
        /// <c>true</c>; otherwise <c>false</c>.
        /// </remarks>
        /// <param name="obj">
        /// The object to compare with the current instance.
        /// </param>
        /// <returns>
        /// <c>true</c> if the specified object is equal to the current instance;
        /// otherwise, <c>false</c>.
        /// </returns>
        public override bool Equals(object obj)
        {
            // Comparison is against the interface, so any IAnomalyThresholds implementation with
            // the same nine values compares equal, not only an AnomalyThresholds.
            var anomalyThresholds = obj as IAnomalyThresholds;

            if (anomalyThresholds == null)
            {
                return false;
            }

            // The static object.Equals boxes both floats and uses float.Equals, so two NaN
            // thresholds compare equal, which == would not; evaluation stops at the first
            // mismatch.
            return Equals(Region5S, anomalyThresholds.Region5S) &&
                   Equals(Baseline, anomalyThresholds.Baseline) &&
                   Equals(FastRegion, anomalyThresholds.FastRegion) &&
                   Equals(InterRegion, anomalyThresholds.InterRegion) &&
                   Equals(PostRegion, anomalyThresholds.PostRegion) &&
                   Equals(PrecursorRegion, anomalyThresholds.PrecursorRegion) &&
                   Equals(PreRegion, anomalyThresholds.PreRegion) &&
                   Equals(RibosomalRatio, anomalyThresholds.RibosomalRatio) &&
                   Equals(Unseen, anomalyThresholds.Unseen);
        }

        /// <summary>
        /// Returns the hashcode of the instance variable <see cref="DAMRIN" />.
        /// </summary>
        /// <returns>
        /// The hashcode of the instance variable <see cref="DAMRIN" />.
        /// </returns>
        public override int GetHashCode()
        {
            return damRIN.GetHashCode();
        }
    }
}
