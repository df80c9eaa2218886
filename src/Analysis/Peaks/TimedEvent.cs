namespace Agilent.Bioanalyzer.Analysis.Peaks {
    /// <summary>
    /// This is a class for passing timed events from the user interface to the analysis level.
    /// </summary>
    public class TimedEvent {
        /// <summary>
        /// Time of the timed event.
        /// </summary>
        public float Time { get; private set; }
        /// <summary>
        /// Value of the timed event, meaning depends on event code.
        /// </summary>
        public float Value { get; private set; }
        /// <summary>
        /// Code of the timed event, determines meaning if Value.
        /// </summary>
        public int Code {get; private set; }

        /// <summary>
        /// Factory method for a integration start event.
        /// </summary>
        /// <param name="time">Time of the event in [min].</param>
        /// <returns>A TimedEvent object representing the event.</returns>
        public static TimedEvent IntegrationStart(float time) {
            // The setters are private, so these factory methods are the only way to build an
            // event. The object initializer compiles because it runs inside the class.
            return new TimedEvent { Time = time, Value = 0, Code = -6 };
        }
        /// <summary>
        /// Factory method for a integration stop event.
        /// </summary>
        /// <param name="time">Time of the event in [min].</param>
        /// <returns>A TimedEvent object representing the event.</returns>
        public static TimedEvent IntegrationStop(float time) {
            // Start and stop use the same code magnitude and differ only in sign. Value has no use
            // for either of them and stays at zero.
            return new TimedEvent { Time = time, Value = 0, Code = 6 };
        }
        /// <summary>
        ///  Factory method for a slope sensitivity event.
        /// </summary>
        /// <param name="time">Time of the event in [min].</param>
        /// <param name="value">Slope sensitivity event value as a number between 0 and 16.</param>
        /// <returns>A TimedEvent object representing the event.</returns>
        public static TimedEvent SlopeSensitivity(float time, float value) {
            // Value is passed on unchecked, so keeping it within 0 to 16 is the caller's job.
            return new TimedEvent { Time = time, Value = value, Code = 12 };
        }
    }
}
