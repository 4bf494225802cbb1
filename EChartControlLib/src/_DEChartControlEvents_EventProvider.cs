namespace EChartControlLib {
    
    
    internal sealed partial class _DEChartControlEvents_EventProvider : _DEChartControlEvents_Event, System.IDisposable {
        
        // Connection point container for outgoing interfaces
        private System.Runtime.InteropServices.ComTypes.IConnectionPointContainer m_ConnectionPointContainer;
        
        // Array containing all the event sinks
        private System.Collections.ArrayList m_aEventSinkHelpers;
        
        // Connection point for this event interface
        private System.Runtime.InteropServices.ComTypes.IConnectionPoint m_ConnectionPoint;

        // Event interface Guid
        private static System.Guid m_uuid = new System.Guid(new byte[] {
                    125,
                    136,
                    52,
                    3,
                    137,
                    146,
                    85,
                    67,
                    132,
                    29,
                    1,
                    166,
                    230,
                    130,
                    98,
                    85});
        
        // Initialize Connection Point
        private void Init() {
            System.Runtime.InteropServices.ComTypes.IConnectionPoint ConnectionPoint;
            // FindConnectionPoint takes the Guid by ref, so a local copy is passed to keep the
            // shared static identifier from being changed by the call.
            System.Guid tmp = m_uuid;
            // A failing HRESULT, such as the container not offering this event interface, surfaces
            // as an exception and leaves the connection point and sink list unset.
            m_ConnectionPointContainer.FindConnectionPoint(ref tmp, out ConnectionPoint);
            m_ConnectionPoint = ConnectionPoint;
            // The sink list stays null until Init has run.
            m_aEventSinkHelpers = new System.Collections.ArrayList();
        }
        
        // Class constructor. Initialize a object to receive the connection point
        public _DEChartControlEvents_EventProvider(object connectionPointContainer) {
            // This cast throws at construction if the object does not implement
            // IConnectionPointContainer.
            m_ConnectionPointContainer = ((System.Runtime.InteropServices.ComTypes.IConnectionPointContainer)(connectionPointContainer));
        }
        
        // prepare to shutdown this object.  Call this method when
        // you want to shut down a multi-use object
        public void Dispose() {
            Finalize();
            // Cleanup has already run above, so the finalizer is suppressed to keep it from
            // running a second time.
            System.GC.SuppressFinalize(this);
        }
    }
}
