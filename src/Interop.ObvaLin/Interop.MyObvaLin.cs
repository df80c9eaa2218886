#pragma warning disable 1591

namespace Interop.ObvaLin {
    
    
    /// <summary>
    /// Helper class containing the _IAgtUICompLogBookInfoEvents_Event sink helper.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterfaceAttribute(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [global::System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class _IAgtUICompLogBookInfoEvents_SinkHelper : Interop.ObvaLin._IAgtUICompLogBookInfoEvents {
        /// <summary>
        /// Holds the cookie for the connection.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Simple constructor.
        /// </summary>
        internal _IAgtUICompLogBookInfoEvents_SinkHelper() {
            // Zero until a connection assigns a cookie; this constructor never connects the sink.
            this.m_dwCookie = 0;
        }
    }
    
    /// <summary>
    /// Provider class for _IAgtUICompLogBookInfoEvents_Event.
    /// </summary>
    internal sealed partial class _IAgtUICompLogBookInfoEvents_EventProvider : Interop.ObvaLin._IAgtUICompLogBookInfoEvents_Event, System.IDisposable {
        
        /// <summary>
        /// Reference to the connection point container.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        /// <summary>
        /// Reference to the connection point.
        /// </summary>
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;
        
        /// <summary>
        /// The list of connected _IAgtUICompLogBookInfoEvents_SinkHelper sinks.
        /// </summary>
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        /// <summary>
        /// Finds the connection point and prepares the list of sinks.
        /// </summary>
        private void Init() {
            // Starts as null so the out argument of FindConnectionPoint is its only source.
            System.Runtime.InteropServices.ComTypes.IConnectionPoint pCP = null;
            // This GUID names the event interface whose connection point is looked up.
            // Guid(byte[]) reads the first three fields little-endian, so changing any byte asks
            // for a different interface.
            System.Guid g = new System.Guid(new byte[] {
                        183,
                        227,
                        188,
                        122,
                        217,
                        25,
                        103,
                        78,
                        153,
                        44,
                        24,
                        80,
                        80,
                        187,
                        190,
                        50});
            // A failing HRESULT from the container surfaces as an exception here, and the sink
            // list below is then never created.
            this.m_ConnectionPointContainer.FindConnectionPoint(ref g, out pCP);
            this.m_ConnectionPoint = pCP;
            // The list is created only after a successful lookup, so it stays null if the lookup
            // throws.
            this.m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        /// <summary>
        /// Constructor for the _IAgtUICompLogBookInfoEvents_EventProvider object.
        /// </summary>
        public _IAgtUICompLogBookInfoEvents_EventProvider(object pContainer) {
            // Throws InvalidCastException if pContainer lacks IConnectionPointContainer; null
            // passes through and only fails later, in Init.
            this.m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(pContainer));
        }
        
        /// <summary>
        /// Releases the sinks and the connection point and suppresses later finalization.
        /// </summary>
        public void Dispose() {
            // Cleanup runs first, and SuppressFinalize follows so the collector does not run the
            // same cleanup a second time.
            if (this.m_ConnectionPoint != null) {
                if (this.m_aEventSinkHelpers != null) {
                    foreach (Interop.ObvaLin._IAgtUICompLogBookInfoEvents_SinkHelper sink in this.m_aEventSinkHelpers) {
                        this.m_ConnectionPoint.Unadvise(sink.m_dwCookie);
                    }
                    this.m_aEventSinkHelpers = null;
                }
                System.Runtime.InteropServices.Marshal.ReleaseComObject(this.m_ConnectionPoint);
                this.m_ConnectionPoint = null;
            }
            System.GC.SuppressFinalize(this);
        }
    }
}

#pragma warning restore 1591
