using System;
using Agilent.Bioanalyzer.Analysis.Types;
using Agilent.Bioanalyzer.Analysis.Types.Collections;
using Interop.dadatac;
using Interop.daitgr12mgrc;
using Agilent.Bioanalyzer.DataContainer;

namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// Provides methods for integration using DA TwelveToneIntegrator. Further reading: Doku Datenauswertungs-Filter
    /// </summary>
    public class TwelveToneIntegrator : Integrator {
        /// <summary>
        /// These three native objects live as long as the integrator and are reused by every
        /// Integrate call. Parameters and timed events added once therefore apply to all later
        /// integrations.
        /// </summary>
        private readonly DA12ToneParamClass twelveToneParams;
        private readonly DA2DDataClass twelveToneData;
        private readonly DA12ToneIntegratorClass twelveToneIntegrator;

        /// <summary>
        /// Creates a new TwelveToneIntegrator instance initialized with provided parameters.
        /// </summary>
        /// <param name="areaReject">Minimum peak area to be accepted.</param>
        /// <param name="initialSlope">Slope sensitivity.</param>
        /// <param name="integrationStartTime">Time of integration stat event [min]</param>
        public TwelveToneIntegrator(float areaReject, float initialSlope, float integrationStartTime) {
            twelveToneParams = new DA12ToneParamClass();
            twelveToneData = new DA2DDataClass();
            twelveToneIntegrator = new DA12ToneIntegratorClass();
            twelveToneParams.PeakParam.AreaReject = areaReject;
            twelveToneParams.PeakParam.InitialSlope = initialSlope;
            // A stop at time 0 followed by a start at the given time keeps the engine from
            // integrating before integrationStartTime. A start time of zero or less adds no
            // events.
            if(integrationStartTime > 0)            {
                AddTimedEvent(TimedEvent.IntegrationStop(0));
                AddTimedEvent(TimedEvent.IntegrationStart(integrationStartTime));
            }
        }

        /// <summary>
        /// Inserts a timed event into the peaks param events.
        /// </summary>
        /// <param name="timedEvent">A timed event to be inserted.</param>
        public void AddTimedEvent(TimedEvent timedEvent) {
            if(timedEvent == null) {
                throw new ArgumentNullException("timedEvent");
            }
            twelveToneParams.AddTimedEvent(timedEvent.Value, timedEvent.Time, timedEvent.Code);
        }

        /// <summary>
        /// Performs integration of peaks from a signal with previously added parameters.
        /// </summary>
        /// <exception cref="AnalysisException">Thrown if a created peak is not compatible with the requested peak class.</exception>
        public override void Integrate<T>(Signal signal, bool useRawTime, out PeakCollection<T> peaks) {
            if(signal == null) {
                throw new ArgumentNullException("signal");
            }
            var signalSelection = useRawTime ? signal.RawSignal : signal.ProcessedSignal;
            double[] timePointData;
            double[] signalPointData;
            signalSelection.XYValues(out timePointData, out signalPointData);
            twelveToneData.CreateExplicitData(ref timePointData, ref signalPointData);
            // DataRate and XAxisScale are rewritten on every call, so the step of the most recent
            // signal wins.
            twelveToneParams.DetectorParam.DataRate = signal.StepX;
            twelveToneParams.DetectorParam.XAxisScale = 1;
            // Integrate
            var peakCollection = twelveToneIntegrator.Integrate(twelveToneData, twelveToneParams);
            peaks = new SimplePeakCollection<T>();
            // The native peak collection is 1-based, so the loop runs from 1 through Count
            // inclusive.
            for (int i = 1; i <= peakCollection.Count(); i++) {
                var instance = new DAPeak(peakCollection.Item(i));
                // check, if the requested and created PeakType are compatible
                if (!(instance is T)) {
                    throw new AnalysisException("Integrate called with incompatible PeakType class.");
                }
                peaks.Add(instance as T);
            }
        }
    }
}
