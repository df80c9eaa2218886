#pragma warning disable 1591

namespace Interop.DataAcqServer
{
    using System.Runtime.InteropServices;
    
    
    /// <summary>
    /// Supporting delegate type for event IDAQInstrumentControlNotify.AcquireStateChanged
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQInstrumentControlNotify_AcquireStateChangedEventHandler(
                [In()] int hConn, 
                [In()] Interop.DataAcqServer.DAQ_ACQUIRE_STATE previousState, 
                [In()] Interop.DataAcqServer.DAQ_ACQUIRE_STATE currentState);
    
    /// <summary>
    /// Supporting delegate type for event IDAQInstrumentControlNotify.DownloadScriptProgress
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQInstrumentControlNotify_DownloadScriptProgressEventHandler(
                [In()] int hConn, 
                [In()] int value, 
                [In()] int max);
    
    /// <summary>
    /// Supporting delegate type for event IDAQInstrumentControlNotify.InstrumentWentOffline
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQInstrumentControlNotify_InstrumentWentOfflineEventHandler(
                [In()] int hConn);
    
    /// <summary>
    /// Supporting delegate type for event IDAQInstrumentControlNotify.QueryClientPID
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQInstrumentControlNotify_QueryClientPIDEventHandler(
                [In(), Out()] ref int clientPID);
    
    /// <summary>
    /// Supporting delegate type for event IDAQInstrumentControlNotify.RunStateChanged
    /// </summary>
    [System.Runtime.InteropServices.ComVisibleAttribute(false)]
    public delegate void _IDAQInstrumentControlNotify_RunStateChangedEventHandler(
                [In()] int hConn, 
                [In()] Interop.DataAcqServer.DAQS_RUN_STATE previousState, 
                [In()] Interop.DataAcqServer.DAQS_RUN_STATE currentState);
}
