using System;
using System.Collections.ObjectModel;

namespace Agilent.Bioanalyzer.Analysis.Fragments.Integrity
{
    /// <summary>
    /// Defines RNA RIN
    /// </summary>
    public class RnaIntegrity : IDisposable
    {
        const float MaximumRin = 10f;
        const float MinimumRin = 1f;

        /// <summary>
        /// Sends the signal and baseline to the Neural Network object
        /// </summary>
        /// <param name="signal">Contains the x,y values</param>
        /// <param name="baseline">Contains the baseline</param>
        /// <param name="regionBounds">Contains the region information</param>
        public RnaIntegrity(Signal signal, Baseline baseline, float[] regionBounds)
        {
            if (signal == null)
            {
                throw new ArgumentNullException("signal");
            }
            if (baseline == null)
            {
                throw new ArgumentNullException("baseline");
            }

            var rawSignal = signal.RawSignal.YValues();
            var processedSignal = signal.ProcessedSignal.YValues();
            // The network is created only after both null checks pass.
            rinNeuralNetwork = new RNAIntegrityNET();
            rinNeuralNetwork.setSignals(rawSignal, processedSignal, regionBounds, signal.StepX, 0f, baseline.Niveau);
        }

        public void Dispose()
        {
            Dispose(true);
            GC.SuppressFinalize(this);
        }

        /// <summary>
        /// A collection of Anomaly objects based on the threshold settings as well as minimum and current total RNA concentration 
        /// </summary>
        public ReadOnlyCollection<Anomaly> Anomalies(IAnomalyThresholds anomalyThresholds, float totalRNAConcentrationMinimum, float currentTotalRNAConcentration)
        {
            // The list is rebuilt on every call from the network's current state. The read-only
            // wrapper keeps callers from adding or removing anomalies.
            return new ReadOnlyCollection<Anomaly>(new AnomalyCollection(rinNeuralNetwork, anomalyThresholds, totalRNAConcentrationMinimum, currentTotalRNAConcentration));
        }

        /// <summary>
        /// The RIN number property
        /// </summary>
        public float RIN()
        {
            var rin = rinNeuralNetwork.getRIN();
            // A NaN score returns 0 to mark the RIN as undefined. Any other score is clamped to
            // 1..10, so 12.3 becomes 10 and 0.4 becomes 1. Zero therefore never means a real
            // score.
            return
                !float.IsNaN(rin)
                    ? Math.Max(Math.Min(rin, MaximumRin), MinimumRin)
                    : 0;
        }

        void Dispose(bool disposing)
        {
            // Repeated Dispose calls release the native network only once.
            if (disposed)
            {
                return;
            }
            rinNeuralNetwork.Dispose();
            disposed = true;
        }

        readonly RNAIntegrityNET rinNeuralNetwork;
        bool disposed;
    }
}
