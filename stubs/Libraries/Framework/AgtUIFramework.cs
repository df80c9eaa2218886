// Stand-in for the UI framework's type library (Interop.AgtUIFramework): the interfaces that the host program
// (stubs/Host) hands to the contexts and UI components, and the enums and event ids that the parts use.
// Objects that other stand-in libraries supply (logbook, role manager, system data) are typed Object here and
// bound late by the Visual Basic callers, as the framework's type library exposed them.
using System;
using System.Collections.Generic;
using System.Runtime.InteropServices;

namespace Interop.AgtUIFramework
{
    /// <summary>A context in the shell's left pane.</summary>
    public interface IAgtUIContext
    {
        void Init(int lngCookie, IAgtAppContext pAppContext, IAgtUIContainer pUIContainer, IAgtUIFramework pUIFramework);
        void Enter();
        void Leave(ref bool blnCancel);
        void Terminate();
        void Update(int lngEventType, ref Array args);
        object Image { get; }
        object MenuItems { get; }
        string Name { get; }
        object ToolBarItems { get; }
    }

    /// <summary>A UI component shown in the shell's body.</summary>
    public interface IAgtUIComponent
    {
        void Init(int lngCookie, IAgtAppContext pAppContext);
        void Show();
        void Hide();
        object MenuItems { get; }
        object ToolBarItems { get; }
        void OnExit();
        void OnPrepareForExit(ref bool blnCancel);
        void OnSelect(object obj, bool blnReLoad, ref Array events, ref Array eventparams);
        void Update(ref Array events, ref Array eventparams);
    }

    public interface IAgtAppContext
    {
        string AppName { get; }
        string AppVersion { get; }
        string CopyrightInfo { get; }
        int hWnd { get; }
        bool IsSecureMode { get; }
        Interop.AgtRegAccess.CRegAccess Registry { get; }
        IAgtUIFWInteraction UIFWInteraction { get; }
        object CurrentUserInfo { get; }
        object SecCabConfig { get; }
        object CommonFeatures { get; }
        object Log { get; }
        object RSManager { get; }
        object SDAL { get; }
        void LockApp();
        void UnlockApp();
        int Msgbox(string prompt, string title = "", AgtMsgBoxStyle style = AgtMsgBoxStyle.vbOKOnly);
        void Update(int lngCookie, int lngEventType, [Optional] ref object args);
    }

    public interface IAgtUIContainer
    {
        void InvokeUIComp(string progId, object events, object eventparams, AgtUIContainerTypes containerType = AgtUIContainerTypes.UIFW_CONTAINER_TYPE_BODY);
        void NotifyUIComp(int lngCookie, int lngEventType, object eventparams);
        void SendEventToUIComp(string progId, int lngCookie, int lngEventType, object eventparams);
        void SendEventToAllUIComps(int lngCookie, int lngEventType, object eventparams);
        void PrepareForExitOfCurrentUIComp(ref bool blnCancel);
    }

    public interface IAgtUIFramework
    {
        void Update(int lngEventType, [Optional] ref object args);
    }

    public interface IAgtUIFWInteraction
    {
        IAgtMenu Menu { get; }
        IAgtStatusBar StatusBar { get; }
        IAgtProgressBar ProgressBar { get; }
        IAgtContextBar ContextBar { get; }
    }

    /// <summary>The menu and toolbar items by command id: Visible(id), Enable(id), Checked(id), Caption(id), ToolTipText(id).</summary>
    public interface IAgtMenu
    {
        AgtMenuItemValues<bool> Visible { get; }
        AgtMenuItemValues<bool> Enable { get; }
        AgtMenuItemValues<bool> Checked { get; }
        AgtMenuItemValues<string> Caption { get; }
        AgtMenuItemValues<string> ToolTipText { get; }
    }

    /// <summary>One value per menu command id; the owner hears of every change.</summary>
    public class AgtMenuItemValues<T>
    {
        private readonly Dictionary<int, T> values_ = new Dictionary<int, T>();
        private readonly Action<int, T> changed_;
        private readonly T default_;

        public AgtMenuItemValues(T defaultValue, Action<int, T> changed)
        {
            default_ = defaultValue;
            changed_ = changed;
        }

        public T this[int id]
        {
            get { T value; return values_.TryGetValue(id, out value) ? value : default_; }
            set { values_[id] = value; if (changed_ != null) changed_(id, value); }
        }

        public bool Has(int id) { return values_.ContainsKey(id); }

        /// <summary>Forgets every value set: the items show as their bands give them.</summary>
        public void Clear() { values_.Clear(); }
    }

    public interface IAgtStatusBar
    {
        string Text { get; set; }
        string InstrumentState { get; set; }
    }

    public interface IAgtProgressBar
    {
        int Min { get; set; }
        int Max { get; set; }
        int Value { get; set; }
    }

    public interface IAgtContextBar
    {
        string Context { get; set; }
        string DocumentState { get; set; }
        void SetEventState(AgtEventLevel level, string text, string toolTip = "", object helpId = null);
        void SetChipImage(int chipType, string well, bool blnHighlight = false);
    }

    public enum AgtUIContainerTypes
    {
        UIFW_CONTAINER_TYPE_BODY = 0,
        eUSER_EXPLORER = 0,
        eHTML_CONTAINER = 0,
        uiHost = 0,
        eCONTAINER_DEFAULT = 0,
        eCONTAINER_SIMPLE = 0,
        eCONTAINER_TOOLBAR = 0,
        uiComp = 0,
        UIFW_CONTAINER_TYPE_DIALOG = 1,
        agtDialogContainer = 1,
        eAgtProcessContainer = 2,
        eAgtUICompType_Export = 2,
    }

    public enum AgtEventLevel
    {
        AGTEV_NOLEVEL = 0,
        EventLevel_None = 0,
        eNONE = 0,
        NoEvent = 0,
        EVENT_LEVEL_filler = 0,
        AGTEV_NORMAL = 1,
        AGTEVENT_INFO = 1,
        BasicEvent = 1,
        PRIORITY_LOW = 1,
        AGTEV_WARNING = 2,
        eWARNING = 2,
        WarnEvent = 2,
        AGTEV_ERROR = 3,
        EVENT_LEVEL_CRITICAL = 3,
        PRIORITY_HIGH = 3,
    }

    /// <summary>The Visual Basic MsgBoxStyle values.</summary>
    public enum AgtMsgBoxStyle
    {
        vbOKOnly = 0,
        agtMsgYesNo = 4,
        agtMsgQuestion = 32,
        vbExclamation = 48,
    }

    public enum UI_DISPLAY_MODE { UI_SINGLE = 0, UI_MULTI = 1 }

    public enum EnumAgtViewSelect { AGT_VIEW_CURRENT_INSTANCE = 0, AGT_VIEW_OTHER_INSTANCE = 1 }

    /// <summary>Framework events; the numbers are the contexts' own event ids where they have one.</summary>
    public enum EnumAgtUIEventType
    {
        AGT_UI_TAB_SWITCH = 1,
        AGT_UI_INFO_IN_RUN = 11,
        AGT_UI_WINDOWSLIST_CHECK = 2008,
        AGT_UI_MENU_ITEM_CLICK = 4002,
        AGT_UI_SAMPLE_SELECT = 4003,
        AGT_UI_FILE_IS_DIRTY = 4005,
        AGT_UI_EXPLORER_NODE_SELECTED = 5001,
        AGT_UI_FILE_SELECTED_IN_UI = 5002,
        AGT_UI_LOCK_WOTKSPACE = 5003,
        AGT_UI_UNLOCK_WOTKSPACE = 5004,
        AGT_UI_GIVE_NOTIFICATION = 5005,
        AGT_UI_ASSISTANT_AFTER_COMMIT = 5006,
        AGT_UI_ASSISTANT_BEFORE_REVERSE = 5007,
        AGT_UI_REL_DATA_CATEGORY_CHECKED = 5008,
        AGT_UI_REL_DATA_INSTANCE_STATUS_CHANGED = 5009,
    }

    public enum UIFMenuID { RecentFile = 37 }

    /// <summary>Notifications that the contexts send; the numbers are the contexts' own ids of the same message.</summary>
    public enum UIFMenuNotifyID { MainTitle = 7, RemoveUIComp = 1008, GetAIApp = 2029 }

    public enum UIFNotifyID { InsertTraceUI = 3017, RemoveTraceUI = 3018, RemoveAllTraces = 3020 }

    public enum UIFToolBarID { Save = 9 }

    public enum AgtFrameworkMethodIDs { TABS_SET_ACTIVE = 3 }

    /// <summary>11: the main menu is disabled while an analysis runs ({False}) and enabled after it ({True}).</summary>
    public enum AgtUIFrameworkCommand { Command_SetAnalysisStatus = 11 }

    public enum AgtFWAppContextItems
    {
        AGT_FW_APCONTEXT_SUPPORTED_ACTIONS = 7,
        AGT_FW_APCONTEXT_OPEN_FILES = 1008,
        AGT_FW_APCONTEXT_FILE_SAVE_AS = 1016,
        AGT_FW_APCONTEXT_CLEAR_ALL_SEL = 1017,
        AGT_FW_APCONTEXT_CLOSING_FILE = 2029,
    }

    public enum AgtFWUIEvents
    {
        AGT_FW_UI_EVENT_ROLLBACK = 3032,
        AGT_FW_UI_EVENT_ABOUT_TO_ROLLBACK = 3040,
        AGT_FW_UI_EVENT_CHECK_FOR_SAVE = 3041,
        AGT_FW_UI_EVENT_IS_DIRTY = 4005,
    }

    public enum ContextMenuItems { UIFW_MENU_ITEM_SAVE = 9, UIFW_MENU_ITEM_SAVE_AS = 10 }

    public enum UIWindowsMenuItems { UIFW_MENU_ITEM_MRU_ASSAY = 37 }

    public enum EventID { UIFW_DO_NOT_PROCESS_PRIORITY_ENABLE_TAB_EVENT = 12 }
}
