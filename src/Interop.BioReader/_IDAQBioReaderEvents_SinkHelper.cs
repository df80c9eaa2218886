#pragma warning disable 1591
namespace Interop.BioReader {
    /// <summary>
    /// ClassInterfaceType.None means COM sees no generated class interface, only the implemented
    /// event interface. FHidden marks the type as hidden in type-library browsers.
    /// </summary>
    [System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)]
    [System.Runtime.InteropServices.TypeLibType(System.Runtime.InteropServices.TypeLibTypeFlags.FHidden)]
    public sealed class _IDAQBioReaderEvents_SinkHelper : _IDAQBioReaderEvents {
        
        /// <summary>
        /// Each delegate field below pairs with exactly one interface method of the same event
        /// name. The fields are public, so any code holding the instance can assign, combine or
        /// clear them at any time; a null field turns its event into a no-op.
        /// </summary>
        public _IDAQBioReaderEvents_DownloadScriptProgressEventHandler m_DownloadScriptProgressDelegate;
        
        public _IDAQBioReaderEvents_StatusChangedEventHandler m_StatusChangedDelegate;
        
        public _IDAQBioReaderEvents_OnErrorEventHandler m_OnErrorDelegate;
        
        public _IDAQBioReaderEvents_InstrumentWentOfflineEventHandler m_InstrumentWentOfflineDelegate;
        
        public _IDAQBioReaderEvents_InstrumentWentOnlineEventHandler m_InstrumentWentOnlineDelegate;
        
        public _IDAQBioReaderEvents_ReplyReceivedEventHandler m_ReplyReceivedDelegate;
        
        public _IDAQBioReaderEvents_ReplyTimeoutEventHandler m_ReplyTimeoutDelegate;
        
        public _IDAQBioReaderEvents_InstrumentErrorOccurredEventHandler m_InstrumentErrorOccurredDelegate;
        
        public _IDAQBioReaderEvents_DownloadFirmwareProgressEventHandler m_DownloadFirmwareProgressDelegate;
        
        public _IDAQBioReaderEvents_NewPacketReceivedEventHandler m_NewPacketReceivedDelegate;
        
        public _IDAQBioReaderEvents_IdnChangedEventHandler m_IdnChangedDelegate;
        
        public _IDAQBioReaderEvents_TestRunningStatusChangedEventHandler m_TestRunningStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_LidOpenStatusChangedEventHandler m_LidOpenStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_ChipPresentStatusChangedEventHandler m_ChipPresentStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_NoStartStatusChangedEventHandler m_NoStartStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_HeaterOnStatusChangedEventHandler m_HeaterOnStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_RedLaserOnStatusChangedEventHandler m_RedLaserOnStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_BlueLedOnStatusChangedEventHandler m_BlueLedOnStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_CurrentScriptStepStatusChangedEventHandler m_CurrentScriptStepStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_NumErrorsStatusChangedEventHandler m_NumErrorsStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_TestPropertyStatusChangedEventHandler m_TestPropertyStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_NotReadyStatusChangedEventHandler m_NotReadyStatusChangedDelegate;
        
        public _IDAQBioReaderEvents_ProgressTaskEventHandler m_ProgressTaskDelegate;
        
        public _IDAQBioReaderEvents_CanHandleNewPacketReceivedEventHandler m_CanHandleNewPacketReceivedDelegate;
        
        /// <summary>
        /// Holds an integer that other code may store here. It starts at 0, and no method in this
        /// class reads or changes it.
        /// </summary>
        public int m_dwCookie;
        
        /// <summary>
        /// Being internal, only code in this assembly can create the helper. Clearing every field
        /// here makes the starting state explicit: no event reaches any handler until its delegate
        /// is assigned.
        /// </summary>
        internal _IDAQBioReaderEvents_SinkHelper() {
            this.m_dwCookie = 0;
            this.m_DownloadScriptProgressDelegate = null;
            this.m_StatusChangedDelegate = null;
            this.m_OnErrorDelegate = null;
            this.m_InstrumentWentOfflineDelegate = null;
            this.m_InstrumentWentOnlineDelegate = null;
            this.m_ReplyReceivedDelegate = null;
            this.m_ReplyTimeoutDelegate = null;
            this.m_InstrumentErrorOccurredDelegate = null;
            this.m_DownloadFirmwareProgressDelegate = null;
            this.m_NewPacketReceivedDelegate = null;
            this.m_IdnChangedDelegate = null;
            this.m_TestRunningStatusChangedDelegate = null;
            this.m_LidOpenStatusChangedDelegate = null;
            this.m_ChipPresentStatusChangedDelegate = null;
            this.m_NoStartStatusChangedDelegate = null;
            this.m_HeaterOnStatusChangedDelegate = null;
            this.m_RedLaserOnStatusChangedDelegate = null;
            this.m_BlueLedOnStatusChangedDelegate = null;
            this.m_CurrentScriptStepStatusChangedDelegate = null;
            this.m_NumErrorsStatusChangedDelegate = null;
            this.m_TestPropertyStatusChangedDelegate = null;
            this.m_NotReadyStatusChangedDelegate = null;
            this.m_ProgressTaskDelegate = null;
            this.m_CanHandleNewPacketReceivedDelegate = null;
        }
        
        /// <summary>
        /// Forwards the two integers unchanged; any scaling, such as showing value 30 of maxVal 120
        /// as 25%, is left to the handler.
        /// </summary>
        public void DownloadScriptProgress(int value, int maxVal) {
            if ((this.m_DownloadScriptProgressDelegate != null)) {
                this.m_DownloadScriptProgressDelegate(value, maxVal);
            }
        }
        
        /// <summary>
        /// The status object is passed on as received, with no null check on pStatus itself.
        /// </summary>
        public void StatusChanged(IDAQReaderStatus pStatus) {
            if ((this.m_StatusChangedDelegate != null)) {
                this.m_StatusChangedDelegate(pStatus);
            }
        }
        
        /// <summary>
        /// The null test guards only the delegate, so a null err string still reaches the handler.
        /// </summary>
        public void OnError(int errNum, int level, string err) {
            if ((this.m_OnErrorDelegate != null)) {
                this.m_OnErrorDelegate(errNum, level, err);
            }
        }
        
        public void InstrumentWentOffline() {
            if ((this.m_InstrumentWentOfflineDelegate != null)) {
                this.m_InstrumentWentOfflineDelegate();
            }
        }
        
        /// <summary>
        /// Forwards all seven identity fields and the downloadRequired flag in their original
        /// order. Handlers must follow that order, since several neighbouring parameters share the
        /// string type and a swap would not fail to compile.
        /// </summary>
        public void InstrumentWentOnline(string firmware, string productId, string serialNum, string clamShell, string company, string instName, bool downloadRequired) {
            if ((this.m_InstrumentWentOnlineDelegate != null)) {
                this.m_InstrumentWentOnlineDelegate(firmware, productId, serialNum, clamShell, company, instName, downloadRequired);
            }
        }
        
        /// <summary>
        /// ReplyReceived and ReplyTimeout share one string signature but use separate fields, so a
        /// handler for one never sees the other.
        /// </summary>
        public void ReplyReceived(string reply) {
            if ((this.m_ReplyReceivedDelegate != null)) {
                this.m_ReplyReceivedDelegate(reply);
            }
        }
        
        public void ReplyTimeout(string reply) {
            if ((this.m_ReplyTimeoutDelegate != null)) {
                this.m_ReplyTimeoutDelegate(reply);
            }
        }
        
        /// <summary>
        /// The description comes first here, while OnError puts its number first. The two delegate
        /// types therefore differ and cannot share a handler.
        /// </summary>
        public void InstrumentErrorOccurred(string desc, int errorCode, int errorLevel) {
            if ((this.m_InstrumentErrorOccurredDelegate != null)) {
                this.m_InstrumentErrorOccurredDelegate(desc, errorCode, errorLevel);
            }
        }
        
        public void DownloadFirmwareProgress(int value, int maxVal, string description) {
            if ((this.m_DownloadFirmwareProgressDelegate != null)) {
                this.m_DownloadFirmwareProgressDelegate(value, maxVal, description);
            }
        }
        
        /// <summary>
        /// The packet arrives as a reference to one byte plus a length. Passing it on by ref gives
        /// the handler that same reference, so a write through pPacket reaches the caller's
        /// storage; dwLength is passed by value.
        /// </summary>
        public void NewPacketReceived(ref byte pPacket, uint dwLength) {
            if ((this.m_NewPacketReceivedDelegate != null)) {
                this.m_NewPacketReceivedDelegate(ref pPacket, dwLength);
            }
        }
        
        /// <summary>
        /// Same six identity strings as InstrumentWentOnline, without the downloadRequired flag.
        /// </summary>
        public void IdnChanged(string firmware, string productId, string serialNum, string clamShell, string company, string instName) {
            if ((this.m_IdnChangedDelegate != null)) {
                this.m_IdnChangedDelegate(firmware, productId, serialNum, clamShell, company, instName);
            }
        }
        
        /// <summary>
        /// Each of the boolean status callbacks below passes only the new value, so a handler that
        /// needs the previous state must keep it itself.
        /// </summary>
        public void TestRunningStatusChanged(bool newValue) {
            if ((this.m_TestRunningStatusChangedDelegate != null)) {
                this.m_TestRunningStatusChangedDelegate(newValue);
            }
        }
        
        public void LidOpenStatusChanged(bool newValue) {
            if ((this.m_LidOpenStatusChangedDelegate != null)) {
                this.m_LidOpenStatusChangedDelegate(newValue);
            }
        }
        
        public void ChipPresentStatusChanged(bool newVal) {
            if ((this.m_ChipPresentStatusChangedDelegate != null)) {
                this.m_ChipPresentStatusChangedDelegate(newVal);
            }
        }
        
        public void NoStartStatusChanged(bool newVal) {
            if ((this.m_NoStartStatusChangedDelegate != null)) {
                this.m_NoStartStatusChangedDelegate(newVal);
            }
        }
        
        public void HeaterOnStatusChanged(bool newVal) {
            if ((this.m_HeaterOnStatusChangedDelegate != null)) {
                this.m_HeaterOnStatusChangedDelegate(newVal);
            }
        }
        
        public void RedLaserOnStatusChanged(bool newVal) {
            if ((this.m_RedLaserOnStatusChangedDelegate != null)) {
                this.m_RedLaserOnStatusChangedDelegate(newVal);
            }
        }
        
        public void BlueLedOnStatusChanged(bool newVal) {
            if ((this.m_BlueLedOnStatusChangedDelegate != null)) {
                this.m_BlueLedOnStatusChangedDelegate(newVal);
            }
        }
        
        /// <summary>
        /// Unlike the boolean callbacks, this and NumErrorsStatusChanged pass both old and new
        /// values. For example, prevVal 3 with newVal 4 lets a handler react to the step change
        /// without tracking state.
        /// </summary>
        public void CurrentScriptStepStatusChanged(int prevVal, int newVal) {
            if ((this.m_CurrentScriptStepStatusChangedDelegate != null)) {
                this.m_CurrentScriptStepStatusChangedDelegate(prevVal, newVal);
            }
        }
        
        public void NumErrorsStatusChanged(int prevVal, int newVal) {
            if ((this.m_NumErrorsStatusChangedDelegate != null)) {
                this.m_NumErrorsStatusChangedDelegate(prevVal, newVal);
            }
        }
        
        /// <summary>
        /// Both values are typed object and forwarded without conversion, so the handler must check
        /// their runtime types.
        /// </summary>
        public void TestPropertyStatusChanged(object prevVal, object newVal) {
            if ((this.m_TestPropertyStatusChangedDelegate != null)) {
                this.m_TestPropertyStatusChangedDelegate(prevVal, newVal);
            }
        }
        
        public void NotReadyStatusChanged(bool newVal) {
            if ((this.m_NotReadyStatusChangedDelegate != null)) {
                this.m_NotReadyStatusChangedDelegate(newVal);
            }
        }
        
        /// <summary>
        /// Forwards minVal, maxVal and actVal unchanged and does no range check. A handler getting
        /// 0, 50, 10 would compute (10 - 0) / (50 - 0) = 20% itself, and must handle maxVal equal
        /// to minVal.
        /// </summary>
        public void ProgressTask(DAQ_ProgressTaskIds TaskID, string Description, int minVal, int maxVal, int actVal) {
            if ((this.m_ProgressTaskDelegate != null)) {
                this.m_ProgressTaskDelegate(TaskID, Description, minVal, maxVal, actVal);
            }
        }
        
        /// <summary>
        /// When no delegate is set, value keeps whatever the caller passed in, so the caller's
        /// starting value acts as the default answer.
        /// </summary>
        public void CanHandleNewPacketReceived(ref bool value) {
            if ((this.m_CanHandleNewPacketReceivedDelegate != null)) {
                // The interface's ref is passed as out, so the handler must assign value, and that
                // assignment flows back to the caller. If several handlers are combined, each one
                // writes in turn and the last write is what the caller sees.
                this.m_CanHandleNewPacketReceivedDelegate(out value);
            }
        }
    }
}
