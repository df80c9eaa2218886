/*
 * Models the anomalies found in an RNA integrity evaluation and builds the list of them from a
 * neural network's scores, one score per category. The AnomalyCollection constructor compares each
 * RNAIntegrityNET score with its threshold from IAnomalyThresholds and adds one anomaly object for
 * each score strictly above it. A concentration below the minimum short-circuits all of this into
 * a single LowTotalRNAConcentration entry. Each Anomaly carries a description and a critical flag.
 * Calling WriteResultInto on each entry sets one Found flag per anomaly on a DARRIN object.
 */
using System;
using System.Collections.Generic;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    /// <summary>
    /// Description and criticality are fixed at construction; both setters are private.
    /// </summary>
    public abstract class Anomaly
    {
        protected Anomaly(string description, bool critical)
        {
            Description = description;
            IsCritical = critical;
        }

        /// <summary>
        /// Each subclass sets exactly one flag on the DARRIN and throws ArgumentNullException for
        /// null. The exception is LowTotalRNAConcentration, which ignores its argument entirely.
        /// </summary>
        public abstract void WriteResultInto(DARRIN darRIN);

        public string Description { get; private set; }

        public bool IsCritical { get; private set; }
    }

    public class AnomalyCollection : List<Anomaly>
    {
        /// <summary>
        /// An empty collection, for callers that fill the list themselves.
        /// </summary>
        public AnomalyCollection()
        {
        }

        public AnomalyCollection(
            RNAIntegrityNET neuralNetwork, IAnomalyThresholds anomalyThresholds,
            float totalRNAConcentrationMinimum, float currentTotalRNAConcentration)
        {
            if (neuralNetwork == null)
            {
                throw new ArgumentNullException("neuralNetwork");
            }

            if (anomalyThresholds == null)
            {
                throw new ArgumentNullException("anomalyThresholds");
            }

            // The concentration is checked first. When it is below the minimum, no network score
            // is read and the list holds only this entry; for example, a minimum of 25 and a
            // current value of 24.9 give one entry. A value equal to the minimum goes on to the
            // score checks.
            if (currentTotalRNAConcentration < totalRNAConcentrationMinimum)
            {
                Add(new LowTotalRNAConcentration());
                return;
            }

            // Each comparison is a strict greater-than, so a score equal to its threshold is not
            // an anomaly. The checks are independent, so several anomalies can be added, always in
            // this fixed order.
            if (neuralNetwork.getAnomaly5S() > anomalyThresholds.Region5S)
            {
                Add(new Region5SAnomaly());
            }

            if (neuralNetwork.getAnomalyBaseline() > anomalyThresholds.Baseline)
            {
                Add(new BaselineAnomaly());
            }

            if (neuralNetwork.getAnomalyFast() > anomalyThresholds.FastRegion)
            {
                Add(new FastRegionAnomaly());
            }

            if (neuralNetwork.getAnomalyInter() > anomalyThresholds.InterRegion)
            {
                Add(new InterRegionAnomaly());
            }

            if (neuralNetwork.getAnomalyPost() > anomalyThresholds.PostRegion)
            {
                Add(new PostRegionAnomaly());
            }

            if (neuralNetwork.getAnomalyPrecursor() > anomalyThresholds.PrecursorRegion)
            {
                Add(new PrecursorRegionAnomaly());
            }

            if (neuralNetwork.getAnomalyPre() > anomalyThresholds.PreRegion)
            {
                Add(new PreRegionAnomaly());
            }

            if (neuralNetwork.getAnomalyRibosomalRatio() > anomalyThresholds.RibosomalRatio)
            {
                Add(new RibosomalRatioAnomaly());
            }

            if (neuralNetwork.getAnomalyUnseen() > anomalyThresholds.Unseen)
            {
                Add(new UnseenAnomaly());
            }
        }
    }

    public class BaselineAnomaly : Anomaly
    {
        public BaselineAnomaly()
            : base("Unexpected baseline signal.", true)
        {
        }

        /// <summary>
        /// Only ever sets the flag to true and never clears it, so a DARRIN keeps flags set by
        /// earlier writes.
        /// </summary>
        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyBaseline = true;
        }
    }

    public class FastRegionAnomaly : Anomaly
    {
        public FastRegionAnomaly()
            : base("Unexpected signal in fast region.", true)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyFastRegion = true;
        }
    }

    public class InterRegionAnomaly : Anomaly
    {
        public InterRegionAnomaly()
            : base("Unexpected signal in inter region.", true)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyInterRegion = true;
        }
    }

    public class LowTotalRNAConcentration : Anomaly
    {
        public LowTotalRNAConcentration()
            : base("Total RNA concentration too low.", true)
        {
        }

        /// <summary>
        /// Accepts null without throwing, unlike every other anomaly here.
        /// </summary>
        public override void WriteResultInto(DARRIN darRIN)
        {
            // Because it would not do anything, we left it out here.
        }
    }

    public class PostRegionAnomaly : Anomaly
    {
        /// <summary>
        /// Post, precursor and pre region anomalies are the three built with critical set to false.
        /// All the others, including the low-concentration entry, are critical.
        /// </summary>
        public PostRegionAnomaly()
            : base("Unexpected signal in post region.", false)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyPostRegion = true;
        }
    }

    public class PrecursorRegionAnomaly : Anomaly
    {
        public PrecursorRegionAnomaly()
            : base("Unexpected signal in precursor region.", false)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyPrecursorRegion = true;
        }
    }

    public class PreRegionAnomaly : Anomaly
    {
        public PreRegionAnomaly()
            : base("Unexpected signal in pre region.", false)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyPreRegion = true;
        }
    }

    public class Region5SAnomaly : Anomaly
    {
        public Region5SAnomaly()
            : base("Unexpected signal in 5s region.", true)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomaly5SRegion = true;
        }
    }

    public class RibosomalRatioAnomaly : Anomaly
    {
        public RibosomalRatioAnomaly()
            : base("Unexpected ribosomal ratio.", true)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyRibosomalRatio = true;
        }
    }

    /// <summary>
    /// Triggered by the network's Unseen score. Its description speaks of the sample type rather
    /// than a signal region.
    /// </summary>
    public class UnseenAnomaly : Anomaly
    {
        public UnseenAnomaly()
            : base("Unexpected sample type.", true)
        {
        }

        public override void WriteResultInto(DARRIN darRIN)
        {
            if (darRIN == null)
            {
                throw new ArgumentNullException("darRIN");
            }

            darRIN.FoundAnomalyUnseen = true;
        }
    }
}
