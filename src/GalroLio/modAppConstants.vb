Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' Module members are reachable from anywhere in the namespace without naming the module, so
''' renaming or removing a member affects every caller.
''' </summary>
Module modAppConstants

    ' Public Enums
#Region " IntegerDipsolete Global Enumerations "
#End Region

#Region " Global Enumerations "
    ' All the enum names will be appended with Tallalor to make it unique 
    ' so that we don't conflict with any user or DB space enums.

    ' For most cases we use 4 character abbreviations of the product that needs
    ' to be prepended o enums or constants, for example modUIFwCon for UI FW.
    ' For this file, the dedicated library is TallalorGlobal so use TallalorGBL as the
    ' prefix for enums.
    ' Enum members are prepended with 4 character abbreviation of the enum name.



    ' TallalorVespucciRunTypes: used for runstate in ReportDataSource
    Public Enum TallalorVespucciRunTypes
        ''' <summary>
        ''' UIFW_NO_RUN is 0, so a run-state variable that was never assigned reads as "no run".
        ''' </summary>
        UIFW_RUN_COMPLETED = 3
        UIFW_RUN_ABORTED = 2
        UIFW_RUNNING = 1
        UIFW_NO_RUN = 0
    End Enum
    ' TallalorVespucciGateTypes: used in ESD calls for data analysis
    Public Enum TallalorVespucciGateTypes
        UIFW_BLUE_GATE = 1
        UIFW_RED_GATE = 2
        ''' <summary>
        ''' UIFW_NO_GATE is 0, so a gate variable that was never assigned means no gate.
        ''' </summary>
        UIFW_NO_GATE = 0
    End Enum



    ' TallalorVespucciDisplayModeTypes:
    Public Enum TallalorVespucciDisplayModeTypes
        ''' <summary>
        ''' There is no zero member, so a variable that was never assigned holds 0, which is neither
        ''' single nor grid mode.
        ''' </summary>
        UIFW_DISPLAY_MODE_SINGLE = 1
        UIFW_DISPLAY_MODE_GRID = 2
    End Enum

    ' These are UIFW global event codes, which are visible to all the components and 
    ' non- component dll's
    ' These are event ranges that UIFW dependent projects should use for event      
    ' definitions. These are to be used by the declaration of TallalorUIFramework        
    ' interface. There are 5 ranges that are now set up. These codes have to be     
    ' sequential.                                                                   
    Public Enum AgtVespucciEventTypes
        ''' <summary>
        ''' 0 is below TALLALOR_UI_FW_EVENT_RANGE1_MIN, so "unspecified" falls outside every event
        ''' range.
        ''' </summary>
        eUIFW_EVENT_UNSPECIFIED = 0
        eUIFW_EVENT_TAB_SWITCH = 1
        eUIFW_EVENT_SET_TAB_CAPTION = 2
        eUIFW_EVENT_SET_CURRENT_TAB = 3
        eUIFW_EVENT_HIDE_TAB = 4
        eUIFW_EVENT_TAB_CAPTION_CHANGED = 5
        eUIFW_EVENT_SHOW_TAB = 6

        eUIFW_EVENT_SET_APP_CAPTION = 7
        eUIFW_EVENT_SET_CURRENT_TAB_DIRTY = 8
        eUIFW_EVENT_ENABLE_TAB = 9
        eUIFW_EVENT_DISABLE_TAB = 10
        eUIFW_EVENT_ENABLE_OR_DISABLE_MAIN_MENU = 11
        eUIFW_EVENT_SHOW_CONTEXT_TREEVIEW = 12
        eUIFW_EVENT_ENABLE_OR_DISABLE_CONTEXT_SWITCH = 13

        ''' <summary>
        ''' This group uses 1002–1018, inside event range 2 (1001–2000). 1001 is unassigned.
        ''' </summary>
        eUIFW_EVENT_ADD_FILE_IN_DATACONTEXT = 1002
        eUIFW_EVENT_SELECT_NODE_IN_CONTEXT = 1003
        eUIFW_EVENT_UPDATE_FILE_RUN_STATE = 1004
        eUIFW_EVENT_END_OF_RUN_DIALOG_SHOWN = 1005
        eUIFW_EVENT_FILE_OPEN_IN_INSTCONTEXT = 1006    ' file maintenance dialog in IC uses
        ' 1006 as an event to update the file path in data context
        eUIFW_EVENT_GET_ONLINE_INSTRUMENTS = 1007
        eUIFW_EVENT_UPDATE_KEY_IN_UICOMPONENTS = 1008
        eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT = 1009
        eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT = 1010
        eUIFW_EVENT_GET_DATA_FILES_OPEN_IN_DATACONTEXT = 1011
        eUIFW_EVENT_GET_DC_FROM_DATACONTEXT = 1012
        eUIFW_EVENT_NEW_DAQ_CREATED = 1013
        eUIFW_EVENT_INVOKE_FEATURE_PROVIDERS = 1014
        eUIFW_EVENT_ADD_ASSAY_IN_METHOD_CONTEXT = 1015
        eUIFW_EVENT_FILE_LOCATION_CHANGED = 1016
        eUIFW_EVENT_LOCK_INSTRUMENT_CONTEXT_TREE = 1017
        eUIFW_EVENT_UNLOCK_INSTRUMENT_CONTEXT_TREE = 1018
        ' Instrument Context events

        eUIFW_EVENT_DISPLAYMODE_CHANGED = 2001
        ''' <summary>
        ''' The instrument context group above starts at 2001 and runs to 2029, inside range 3. The
        ''' values 2004, 2014, 2026 and 2027 are unassigned. Reusing one of them must not clash with
        ''' a value that is already handled elsewhere.
        ''' </summary>
        eUIFW_EVENT_OPEN_FILE_FOR_RUN = 2002
        eUIFW_EVENT_START_RUN = 2003
        eUIFW_EVENT_INIT_CONNECTION = 2005
        eUIFW_EVENT_CHANGE_FILENAME_IN_DATACONTEXT = 2006
        eUIFW_EVENT_DOWNLOAD_FIRMWARE = 2007
        eUIFW_EVENT_WINDOWS_LIST = 2008
        eUIFW_EVENT_UPDATE_TREE_NODE_IMAGE = 2009
        eUIFW_EVENT_UPDATE_INSTR_CARTRIDGE = 2010
        eUIFW_EVENT_CURRENT_KEY = 2011
        eUIFW_EVENT_CURRENT_OBJECT = 2012
        eUIFW_EVENT_ARE_FILES_BEING_ACQUIRED = 2013
        eUIFW_EVENT_UPDATE_VALIDATION_RUN_STATE = 2015
        eUIFW_EVENT_VALIDATION_EXPLORE_NODE_SELECTED = 2016
        eUIFW_EVENT_SILENT_IMPORT = 2017
        eUIFW_EVENT_SILENT_PRINT = 2018
        eUIFW_EVENT_SILENT_EXPORT = 2019
        eUIFW_EVENT_DIAGNOSTICS_RUN_STARTED = 2020
        eUIFW_EVENT_DIAGNOSTICS_RUN_STOPPED = 2021
        eUIFW_EVENT_DIAGNOSTICS_CLEAR = 2022
        eUIFW_EVENT_INVOKE_UICOMP_ELECTROPHERGRAM = 2023
        eUIFW_EVENT_LICENSE_INFO_CHANGED = 2024
        eUIFW_EVENT_STOP_RUN = 2025
        eUIFW_EVENT_TERMINATE_CONNECTION = 2028
        eUIFW_EVENT_CLOSING_FILE = 2029

        ' UIComponent events
        eUIFW_EVENT_SETPOINTS_UPDATED = 3001
        ''' <summary>
        ''' The UIComponent group above starts at 3001 and runs without gaps to 3039, inside range 4
        ''' (3001–4000).
        ''' </summary>
        eUIFW_EVENT_RESULTS_CHANGED = 3002
        eUIFW_EVENT_REGION_MOVED = 3003
        eUIFW_EVENT_MARKER_MOVED = 3004
        eUIFW_EVENT_DATA_FILE_CREATED = 3005
        eUIFW_EVENT_IMPORT_MARKERS_AND_REGIONS = 3006
        eUIFW_EVENT_GET_IMAGES_FOR_PRINT = 3007
        eUIFW_EVENT_STOP_CHIP_IMAGE_BLINKING = 3008
        eUIFW_EVENT_GET_TABLE_FOR_PRINT = 3009
        eUIFW_EVENT_SHOW_SIGNALS = 3010
        eUIFW_EVENT_EXPORT_IMAGES = 3011
        eUIFW_EVENT_RUN_STARTED = 3012
        eUIFW_EVENT_GRID_SELECTION_RANGE = 3013
        eUIFW_EVENT_GRID_SELECTION_SELECTED = 3014
        eUIFW_EVENT_VISIBLE_LIMITS_CHANGED = 3015
        eUIFW_EVENT_IS_COMPARISON_CONTEXT = 3016
        eUIFW_EVENT_OVERLAY_SAMPLE_ADD = 3017
        eUIFW_EVENT_OVERLAY_SAMPLE_REMOVE = 3018
        eUIFW_EVENT_OVERLAY_ALL_SAMPLES = 3019
        eUIFW_EVENT_OVERLAY_DISABLE_ALL = 3020
        eUIFW_EVENT_PROMPT_FOR_SAVE = 3021
        eUIFW_EVENT_QUALIFICATION_CHANGED = 3022
        eUIFW_EVENT_SCALE_MODE_CHANGED = 3023
        eUIFW_EVENT_DISPLAY_HTML_PAGE = 3024
        eUIFW_EVENT_LICENSEINFO_CHANGED = 3025
        eUIFW_EVENT_RELOAD_UICOMPONENT = 3026
        eUIFW_EVENT_IC_TERMINATING_CONNECTION = 3027
        eUIFW_EVENT_RESET_UI_DIALOG_SHOWN = 3028
        eUIFW_EVENT_RESET_UI_CONNECTION_TERMINATED = 3029
        eUIFW_EVENT_LOCK_UNLOCK_UI = 3030
        eUIFW_EVENT_AUTO_EXPORT_PRINT_HANDLED = 3031
        eUIFW_EVENT_CHANGES_ROLLEDBACK = 3032
        eUIFW_EVENT_APPLY_CLICKED = 3033
        eUIFW_EVENT_CHANGES_COMMITTED = 3034
        eUIFW_EVENT_CANCEL_CLICKED = 3035
        eUIFW_EVENT_WF_FINIALIZED = 3036
        eUIFW_EVENT_ENABLE_UI_CONTROLS = 3037
        eUIFW_EVENT_ENABLE_START_BUTTON = 3038
        eUIFW_EVENT_ENHANCED_GEL_VIEW_CHANGED = 3039


        ' IUIFrameworkClient events - These range from 4001 to 4010 
        eUIFW_EVENT_SAMPLE_INFO_CHANGED = 4001
        ''' <summary>
        ''' The values actually run to 4011 and skip 4008. They stay inside range 5, which is
        ''' 4001–5001.
        ''' </summary>
        eUIFW_EVENT_MENU_ITEM_CLICKED = 4002
        eUIFW_EVENT_SAMPLE_CHANGED = 4003
        eUIFW_EVENT_MENU_BAND_OPEN = 4004
        eUIFW_EVENT_IS_DIRTY = 4005
        eUIFW_EVENT_EMERGENCY_USER_SWITCH = 4006
        eUIFW_EVENT_VIEW_SETPOINTS = 4007
        eUIFW_EVENT_AFTER_LOCK_UI = 4009
        eUIFW_EVENT_BEFORE_UNLOCK_UI = 4010
        eUIFW_EVENT_BEFORE_LEAVING_MAIN = 4011
    End Enum

#End Region

    ' Constants for various PROGIDs
    Public Const PROGID_DATA_CONTEXT As String = "zennofen.ctrldatacontext"
    Public Const PROGID_INSTRUMENT_CONTEXT As String = "belrodor.ctrlinstcontext"
    Public Const PROGID_COMPARISON_CONTEXT As String = "agtcompcontext.ctrlcompcontext"
    Public Const PROGID_VALIDATION_CONTEXT As String = "galrolio.ctrlvalidation"
    Public Const PROGID_METHOD_CONTEXT As String = "TallalorMethodContext.CtrMethodContext"
    Public Const PROGID_SYSTEM_CONTEXT As String = "TallalorSystemContext.CtrlSystemContext"
    Public Const PROGID_ASSAYPROPERTY_CTRL As String = "agtuicompassayprop.agtassayproperties"
    Public Const PROGID_CEL_DOTPLOT_CTRL As String = "agtuicompdotplot.agtdotplot"
    Public Const PROGID_CEL_FOCUSDATA_CTRL As String = "agilentuicompfocusgraph.agtfocusgraph"
    Public Const PROGID_CEL_HISTOGRAM_CTRL As String = "agtuicomphistogram.agthistogram"
    Public Const PROGID_CEL_RAWDATA_CTRL As String = "agtuicomprawdata.agtrawdata"
    Public Const PROGID_CHIPIMAGE_CTRL As String = "agtuicompchipimage.agtchipimage"
    Public Const PROGID_CHIPSUMMARY_CTRL As String = "agtuicompchipsummary.agtchipsummary"
    Public Const PROGID_LOGBOOK_CTRL As String = "agtuicomplogbook.agtlogbook"
    Public Const PROGID_MOL_ELECTROPHEROGRAM_CTRL As String = "agtuicompelectropherogram.agtuicompepg"
    Public Const PROGID_MOL_GELIMAGE_CTRL As String = "agtuicompgelcontrol.agtuicompgel"
    Public Const PROGID_MOL_RAWDATA_CTRL As String = "agtmolrawdata.molrawdatauicomp"
    Public Const PROGID_MINIGEL_CTRL As String = "agtuicompminigel.minigel"
    Public Const PROGID_MOL_RFUI_CTRL As String = "agtuicomprfui.agtrfui"
    Public Const PROGID_DISPLAY_HTML_CTRL As String = "gartevia.agtdisplayhtml"
    Public Const PROGID_METHOD_PROPERTIES_CTRL As String = "TallalorUICompMethodProps.MethodPropsCtr"
    Public Const PROGID_MULTI_INSTRUMENT_CTRL As String = "agtuicompmultiinstrument.agtmultiinst"
    Public Const PROGID_SINGLE_INSTRUMENT_CTRL As String = "agtuicompsingleinstrument.agtsingleinst"
    Public Const PROGID_INSTRUMENT_DIAGNOSIS_CTRL As String = "agtuicompinstrdiag.agtinstrdiag"
    Public Const PROGID_RECORDER_CTRL As String = "TallalorUICompRecorder.TallalorRecorder"
    Public Const PROGID_VALID_BASICCONFIG_CTRL As String = "TallalorUICompValidBasicCon.TallalorBasicConfig"
    Public Const PROGID_VALID_BASICEXPLORE_CTRL As String = "TallalorUICompValidBasicCon.TallalorBasicExplore"
    Public Const PROGID_VALID_CONFIG_CTRL As String = "TallalorUICompValidConfig.TallalorConfiguration"
    Public Const PROGID_VALID_RESULTS_CTRL As String = "TallalorUICompValidResults.TallalorUICompValidRes"
    Public Const PROGID_VALID_LOG_CTRL As String = "TallalorUICompValidResults.TallalorUICompValidLog"
    Public Const PROGID_COMPARISONSUMMARY_CTRL As String = "TallalorUICompCmpSummary.TallalorCmpSummary"
    Public Const PROGID_USERS_AND_ROLES_CTRL As String = "agtuicompusersandroles.agtusersandroles"
    Public Const PROGID_FEATURE_SET_TOOL As String = "TallalorUICompFeatureSetTool.TallalorFeatureSet"
    Public Const PROGID_SYSTEM_WIDES_SETTINGS_CTRL As String = "agtuicompsystemwidesettings.agtsettings"
    Public Const PROGID_ARCHIVING As String = "TallalorUICompArchiving.Archiving"


    ' The below are used by the UIFW external events because the functionality of 
    ' these commands will be carried out by the corresponding UIComponents.
    Public Const TALLALOR_UI_FW_MENU_ITEM_RANGE_MIN As Short = 1
    ''' <summary>
    ''' The three dispatch ranges are contiguous and do not overlap: 1–300, 301–750 and 751–10000.
    ''' The ids from 10001 to 12999 belong to none of them. All of these values fit in Short, whose
    ''' maximum is 32767.
    ''' </summary>
    Public Const TALLALOR_UI_FW_MENU_ITEM_RANGE_MAX As Short = 300
    Public Const TALLALOR_CONTEXT_MENU_ITEM_RANGE_MIN As Short = 301
    Public Const TALLALOR_CONTEXT_MENU_ITEM_RANGE_MAX As Short = 750
    Public Const TALLALOR_COMPONENT_MENU_ITEM_RANGE_MIN As Short = 751
    Public Const TALLALOR_COMPONENT_MENU_ITEM_RANGE_MAX As Short = 10000

    ' The below are used by the UIFW external events but handled within UIFW
    Public Const TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE_MIN As Short = 13000
    ''' <summary>
    ''' TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE (13001) lies inside the assay-file range. The windows
    ''' range starts one id after that range ends.
    ''' </summary>
    Public Const TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE_MAX As Short = 14000
    Public Const TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE As Short = 13001
    Public Const TALLALOR_UI_FW_MENU_ITEM_WINDOWS_MIN As Short = 14001
    Public Const TALLALOR_UI_FW_MENU_ITEM_WINDOWS_MAX As Short = 14500

    ' Menu item ids
    Public Const TALLALOR_UI_FW_SEPARATOR As Integer = 27
    Public Const TALLALOR_UI_FW_MENU_ITEM_FILE As Integer = 18
    Public Const TALLALOR_UI_FW_MENU_ITEM_HELP As Integer = 20
    Public Const TALLALOR_UI_FW_MENU_ITEM_ASSAYS As Integer = 13
    Public Const TALLALOR_UI_FW_MENU_ITEM_CONTEXT As Short = 21
    Public Const TALLALOR_UI_FW_MENU_WINDOWS As Short = 22
    Public Const TALLALOR_UI_FW_MENU_ITEM_COMPONENT As Integer = 24
    Public Const TALLALOR_UI_FW_MENU_ITEM_TREEVIEW As Integer = 25
    Public Const TALLALOR_UI_FW_MENU_ITEM_LOWERLEFTPANEL As Integer = 26
    Public Const TALLALOR_UI_FW_MENU_ITEM_SETPOINTS As Integer = 85
    Public Const TALLALOR_UI_FW_MENU_ITEM_OPEN As Integer = 8
    Public Const TALLALOR_UI_FW_MENU_ITEM_SAVE As Integer = 9
    Public Const TALLALOR_UI_FW_MENU_ITEM_SAVEAS As Integer = 10
    Public Const TALLALOR_UI_FW_MENU_ITEM_EXPORT As Integer = 11
    Public Const TALLALOR_UI_FW_MENU_ITEM_PAGESETUP As Integer = 12
    Public Const TALLALOR_UI_FW_MENU_ITEM_PRINTERSETUP As Integer = 19
    Public Const TALLALOR_UI_FW_MENU_ITEM_PRINT As Integer = 29
    Public Const TALLALOR_UI_FW_MENU_ITEM_EXIT As Integer = 14
    Public Const TALLALOR_UI_FW_MENU_ITEM_CLOSE As Integer = 15
    Public Const TALLALOR_UI_FW_MENU_ITEM_ABOUT As Integer = 16
    Public Const TALLALOR_UI_FW_MENU_ITEM_CONTENTS As Integer = 17
    Public Const TALLALOR_UI_FW_MENU_ITEM_OPENASSAY As Integer = 1
    Public Const TALLALOR_UI_FW_MENU_ITEM_NEWASSAY As Integer = 51
    Public Const TALLALOR_UI_FW_MENU_ITEM_SAVEASSAY As Integer = 3
    Public Const TALLALOR_UI_FW_MENU_ITEM_SAVEASSAYAS As Integer = 4
    Public Const TALLALOR_UI_FW_MENU_ITEM_ASSAYDEVELOPER As Integer = 5
    ''' <summary>
    ''' 1751 lies in the component range (751–10000), not in the UIFW range (1–300).
    ''' </summary>
    Public Const TALLALOR_UI_FW_MENU_ITEM_START As Integer = 1751
    Public Const TALLALOR_UI_FW_MENU_ITEM_CONTEXTCOMBO As Integer = 7
    ''' <summary>
    ''' The recent-file ids are consecutive: RECENTFILEn = 36 + n, so RECENTFILE3 = 39. A
    ''' RECENTFILE11 would be 47, which is already TALLALOR_UI_FW_MENU_ITEM_TOOLS.
    ''' </summary>
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 As Integer = 37
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE2 As Integer = 38
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE3 As Integer = 39
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE4 As Integer = 40
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE5 As Integer = 41
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE6 As Integer = 42
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE7 As Integer = 43
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE8 As Integer = 44
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE9 As Integer = 45
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE10 As Integer = 46
    Public Const TALLALOR_UI_FW_MENU_ITEM_TOOLS As Integer = 47
    Public Const TALLALOR_UI_FW_MENU_ITEM_IMPORT As Integer = 49
    Public Const TALLALOR_UI_FW_MENU_ITEM_CLOSEALL As Integer = 50
    Public Const TALLALOR_UI_FW_MENU_ITEM_GRIDSELECTION As Integer = 53
    Public Const TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB As Integer = 54
    Public Const TALLALOR_UI_FW_MENU_ITEM_REGISTRATION As Integer = 55
    ''' <summary>
    ''' The recent-assay ids follow RECENTASSAYFILEn = 55 + n, so RECENTASSAYFILE5 = 60. A sixth
    ''' entry would be 61, which is already TALLALOR_UI_FW_MENU_ITEM_NEW.
    ''' </summary>
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTASSAYFILE1 As Integer = 56
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTASSAYFILE2 As Integer = 57
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTASSAYFILE3 As Integer = 58
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTASSAYFILE4 As Integer = 59
    Public Const TALLALOR_UI_FW_MENU_ITEM_RECENTASSAYFILE5 As Integer = 60
    Public Const TALLALOR_UI_FW_MENU_ITEM_CELL As Integer = 30
    Public Const TALLALOR_UI_FW_MENU_ITEM_MOLECULAR As Integer = 31
    Public Const TALLALOR_UI_FW_MENU_ITEM_DEMO As Integer = 36
    Public Const TALLALOR_UI_FW_MENU_ITEM_NEW As Integer = 61
    Public Const TALLALOR_UI_FW_MENU_ITEM_BIOANALYZERONLINE As Integer = 62
    Public Const TALLALOR_UI_FW_MENU_ITEM_ONLINESTORE As Integer = 63
    Public Const TALLALOR_UI_FW_MENU_ITEM_BIOANALYZERUSERFORUM As Integer = 64
    Public Const TALLALOR_UI_FW_MENU_ITEM_CONTEXTBAR As Integer = 70
    Public Const TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE As Integer = 72
    Public Const TALLALOR_UI_FW_MENU_ITEM_CHANGEPASSWORD As Integer = 73
    Public Const TALLALOR_UI_FW_MENU_ITEM_CHANGE_USER As Integer = 74
    Public Const TALLALOR_UI_FW_MENU_ITEM_LOCKAPP As Integer = 75
    Public Const TALLALOR_UI_FW_MENU_ITEM_DIVERSILAB_ONLINE As Integer = 83
    Public Const TALLALOR_UI_FW_MENU_ITEM_RINDB As Integer = 86
    Public Const TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE As Integer = 78
    Public Const TALLALOR_UI_FW_MENU_ITEM_ERROR_REPORT As Integer = 84
    Public Const TALLALOR_UI_FW_MENU_ITEM_APPROVE_WF As Integer = 79
    Public Const TALLALOR_UI_FW_MENU_ITEM_REJECT_WF As Integer = 80
    Public Const TALLALOR_UI_FW_MENU_ITEM_REVOKE_WF As Integer = 81
    Public Const TALLALOR_UI_FW_MENU_WORKFLOW As Integer = 82

    ' Feature groups and features
    Public Const GROUP_NAME_SPE As String = "SetpointExplorer"
    Public Const GROUP_NICE_NAME_SPE As String = "Setpoint Explorer"
    Public Const FID_SPE_NORMAL_SETPOINTS As String = "Normal Setpoints"
    Public Const FID_SPE_ADVANCED_SETPOINTS As String = "Advanced Setpoints"
    Public Const FID_SPE_ALL_SETPOINTS As String = "All Setpoints"
    Public Const FID_SPE_INTERNAL_SETPOINTS As String = "Internal Setpoints"
    Public Const GROUP_NAME_COMPARISON As String = "Comparison"
    Public Const GROUP_NICE_NAME_COMPARISON As String = "Comparison Context"
    Public Const FEATURE_COMPARISON_CREATE_MODIFY_FILE As String = "Create and Modify File"

    ' Event ranges
    Public Const TALLALOR_UI_FW_EVENT_RANGE1_MIN As Integer = 1
    ''' <summary>
    ''' Each range matches one group of TallalorVespucciEventTypes. Ranges 1–4 each span 1000 codes,
    ''' from 1 to 4000.
    ''' </summary>
    Public Const TALLALOR_UI_FW_EVENT_RANGE1_MAX As Integer = 1000
    Public Const TALLALOR_UI_FW_EVENT_RANGE2_MIN As Integer = 1001
    Public Const TALLALOR_UI_FW_EVENT_RANGE2_MAX As Integer = 2000
    Public Const TALLALOR_UI_FW_EVENT_RANGE3_MIN As Integer = 2001
    Public Const TALLALOR_UI_FW_EVENT_RANGE3_MAX As Integer = 3000
    Public Const TALLALOR_UI_FW_EVENT_RANGE4_MIN As Integer = 3001
    Public Const TALLALOR_UI_FW_EVENT_RANGE4_MAX As Integer = 4000
    Public Const TALLALOR_UI_FW_EVENT_RANGE5_MIN As Integer = 4001
    Public Const TALLALOR_UI_FW_EVENT_RANGE5_MAX As Integer = 5001

    ' Export image types
    Public Const TALLALOR_EXPORT_IMAGE_TYPE_BMP As String = "BMP"
    Public Const TALLALOR_EXPORT_IMAGE_TYPE_JPEG As String = "JPEG"
    Public Const TALLALOR_EXPORT_IMAGE_TYPE_TIFF As String = "TIFF"
    Public Const TALLALOR_EXPORT_IMAGE_TYPE_WMF As String = "WMF"

    ' Process snapshot
    Private Const PROCESS_TERMINATE As Integer = 1
    Private Const TH32CS_SNAPPROCESS As Short = 2
    Private Const MAX_PATH As Short = 260
    Private Const MAX_CHAR As Short = 15

    ''' <summary>
    ''' The field order and sizes follow the Win32 toolhelp PROCESSENTRY32 layout. Reordering or
    ''' retyping a field shifts every field after it when the structure is marshaled.
    ''' </summary>
    Private Structure PROCESSENTRY32
        Public dwSize As Integer
        Public cntUsage As Integer
        Public th32ProcessID As Integer
        Public th32DefaultHeapID As Integer
        Public th32ModuleID As Integer
        Public cntThreads As Integer
        Public th32ParentProcessID As Integer
        Public pcPriClassBase As Integer
        Public dwFlags As Integer
        ''' <summary>
        ''' The name is returned as a fixed-length, null-terminated character buffer. Characters
        ''' after the terminator are not part of the file name.
        ''' </summary>
        <MarshalAs(UnmanagedType.ByValArray, SizeConst:=261), VBFixedString(260)> Public szExeFile() As Char
    End Structure

    ' Retrieve the SubBand
    Public Sub GetSubBands(ByRef abar As Object, ByVal strBandName As String, ByRef vntData As Object)

        ' This walks a band and, depth-first, every band reachable through a tool's SubBand. It
        ' appends one saved entry per band to vntData. A band always comes before its own
        ' sub-bands. For example, a parent whose first tool opens band A and whose second tool
        ' opens band B gives parent, A, then B. vntData is shared across all recursion levels, so
        ' the results accumulate in a single array.
        Dim intCtr As Integer
        Dim strSubBand As String
        ' strBandName passed from IntTreeGetSubBands (ie, treeview band EXP00) will be
        ' treated as parent and below sub-bands will be added  as child and it's as a
        ' reference to EXP parent number. If any sub-bands (ie, EXP001_TYPED, EXP029_DETAIL
        ' JOBX or STAT) to build abar.Bands("EXP00").Tools("EXP00+digits"), it will return 
        ' back the command to call subroutine AddObjectsToTrees in DataContext. The logic
        ' to get the sub-band using recursive repeats at every level until the arrived at
        ' last level of DB structure.

        ' iCtr is used to give reference number to each tool
        ' If sub-band is the smallest set, it process within in sub-routine and returns back
        ' the process to IkyupInstructTree routine

        On Error GoTo MyErrorHandler

        ' If vntData is not initalized, initialize it
        If IsNothing(vntData) Then
            ReDim vntData(0)
        Else
            ' If vntData is Nothing, a one-slot array is created. Otherwise the array grows by one
            ' and existing entries are kept. The new slot is filled by Save on the next line. If
            ' Save raises an error, the slot stays at the end, empty.
            ReDim Preserve vntData(UBound(vntData) + 1)
        End If
        ' Add the sub-band
        vntData(UBound(vntData)) = abar.Save(strBandName, "", 2)

        ' Get all the sub-bands
        For intCtr = 0 To (abar.Bands(strBandName).Tools.Count - 1)
            ' When a band has no tools, Count - 1 is -1 and the loop body never runs.
            strSubBand = abar.Bands(strBandName).Tools(intCtr).SubBand
            ' Len returns 0 for both an empty string and Nothing, so tools without a sub-band are
            ' skipped. Any nonzero length counts as True.
            If Len(strSubBand) Then
                ' Each nested call has its own error handler. A failure inside a sub-band is
                ' logged there and returns normally, so the remaining tools at this level are
                ' still processed.
                GetSubBands(abar, strSubBand, vntData)
            End If
        Next intCtr

        ' Without this exit, a successful call would fall through into the handler and log an
        ' error.
        Exit Sub

MyErrorHandler:
        ' The error is traced and not raised again. The caller cannot tell from the call itself
        ' that it failed, and vntData keeps whatever entries were added before the error.
        Codesite.TraceError(Err.Description, Categories.UICompAbar)

    End Sub

End Module
