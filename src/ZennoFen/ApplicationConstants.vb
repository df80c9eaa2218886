' Holds the data context's shared constants and helper routines: help ids, tree node captions and
' image indexes, file dialog filters, registry value names, control ProgIDs, framework menu ids
' and event numbers. EventTypes is the base from which the other event enum and the event
' constants take their values, and those values fall into the thousand-wide blocks given by the
' RANGE constants. The helpers test files (read-only flag, exclusive-open probe, extension),
' shorten paths through shlwapi, report errors through the shared trace object and a message box,
' and recursively collect saved menu bands. The trace object is the only state the routines share.
Option Explicit On

Imports System.Runtime.InteropServices ' Required for DllImport
Imports System.Text ' Required for StringBuilder
Imports System.IO
Imports System.Drawing
Imports System.Windows.Forms

Friend Module ApplicationConstants
    ''' <summary>
    ''' Created when the module is first used; GetSubBands and ShowError write their errors through
    ''' this one trace object.
    ''' </summary>
    Public Codesite As New Agilent.Bioanalyzer.Diagnostics.CodesiteTrace("Data Context", Color.OliveDrab)

    ' Help IDs
    Friend Const IDH_UI_FRAMEWORK_2100_EXPERT_CLOSE_DIALOG = 100090020
    Friend Const IDH_LOGBOOK_GENERAL = 500000000
    Friend Const IDH_LOGBOOK_RUN_LOGBOOK = 500010010
    Friend Const IDH_DATA_CONTEXT_GENERAL = 600000000

    ' Nodes
    Friend Const Node_ROOT As String = "Root"
    Friend Const Node_TEXT_ROOT As String = "All Files"
    Friend Const Node_TEXT_ALL_SAMPLE As String = "All Samples"
    Friend Const Node_TEXT_SINGLE_SAMPLE As String = "Single Sample"

    ''' <summary>
    ''' The image indexes run from 0 to 9 without gaps, so a new image constant would take 10.
    ''' </summary>
    Friend Const Node_IMG_ALL_SAMPLE = 0
    Friend Const Node_IMG_SINGLE_SAMPLE = 1
    Friend Const Node_IMG_ROOT = 2
    Friend Const Node_IMG_DNA = 3
    Friend Const Node_IMG_PROTEIN = 4
    Friend Const Node_IMG_RNA = 5
    Friend Const Node_IMG_CELL = 6
    Friend Const Node_IMG_BBCI = 7
    Friend Const Node_IMG_LIPID = 8
    Friend Const Node_IMG_NEUTRAL = 9

    ' Definition for file filters
    Friend Const OLD_BIOANALYZER_DATA_FILES_FILTER As String = "Old Bioanalyzer Files (*.cld,*.cad)|*.cld;*.cad"
    Friend Const OLD_BIOANALYZER_ASSAY_FILES_FILTER As String = "Old Bioanalyzer Files (*.asy,*.csy)|*.asy;*.csy"
    Friend Const OLD_BIOANALYZER_FILES_FILTER As String = "Old Bioanalyzer Files (*.asy,*.cld,*.csy,*.cad)|*.asy;*.cld;*.csy;*.cad"
    ''' <summary>
    ''' These descriptions begin with a space and carry no leading name, so they read as a
    ''' continuation of text placed in front of them.
    ''' </summary>
    Friend Const VESPUCCI_BINARY_ASSAY_FILES_FILTER As String = " Assay Files in binary format (*.xsy)|*.xsy"
    Friend Const VESPUCCI_BINARY_DATA_FILES_FILTER As String = " Data Files in binary format (*.xad)|*.xad"
    Friend Const VESPUCCI_ASSAY_FILES_FILTER As String = " Files (*.xsy)|*.xsy"
    Friend Const VESPUCCI_DATA_FILES_FILTER As String = " Files (*.xad)|*.xad"
    Friend Const VESPUCCI_ASSAY_AND_DATA_FILES_FILTER As String = " Files (*.xsy,*.xad)|*.xsy;*.xad"

    Friend Const INVALID_SAMPLE_ID As Integer = -1

    Friend Const DATAFILES_PATH = "Data"
    Friend Const CONFIGURATION_PATH = "Configuration"
    Friend Const DATA_CONTEXT_HELP_PAGE = "Data_Context_Help_Page.htm"

    ' Registry Values
    Friend Const REGVAL_STR_INSTALLDIRECTORY = "InstallDirectory"
    Friend Const REGVAL_STR_HELP = "Help"
    Friend Const REGVAL_STR_DATAFILEFORMAT = "DataFileFormat"
    Friend Const REGVAL_DW_AUTOEXPORT = "AutoExport"
    Friend Const REGVAL_DW_AUTOPRINT = "AutoPrint"
    Friend Const REGVAL_DW_AUTOEXPORTDB = "AutoExportDB"
    Friend Const REGVAL_SZ_APP_STYLE_SHEET = "AppStyleSheet"
    Friend Const REGVAL_STR_RECENTFILE = "RecentFile"
    Friend Const REGVAL_STR_RECENT_ASSAY = "RecentAssay"
    Friend Const REGVAL_SZ_OPEN_FILE_PATH = "OpenFilePath"
    Friend Const REGVAL_SZ_IMPORT_FILE_PATH = "ImportFilePath"

    ' Progids
    Friend Const PROGID_ASSAYPROPERTY_CTRL As String = "agtuicompassayprop.agtassayproperties"
    Friend Const PROGID_CEL_DOTPLOT_CTRL As String = "agtuicompdotplot.agtdotplot"
    Friend Const PROGID_CEL_HISTOGRAM_CTRL As String = "agtuicomphistogram.agthistogram"
    Friend Const PROGID_CEL_RAWDATA_CTRL As String = "agtuicomprawdata.agtrawdata"
    Friend Const PROGID_CHIPIMAGE_CTRL As String = "agtuicompchipimage.agtchipimage"
    Friend Const PROGID_CHIPSUMMARY_CTRL As String = "agtuicompchipsummary.agtchipsummary"
    Friend Const PROGID_LOGBOOK_CTRL As String = "agtuicomplogbook.agtlogbook"
    Friend Const PROGID_MOL_ELECTROPHEROGRAM_CTRL As String = "agtuicompelectropherogram.agtuicompepg"
    Friend Const PROGID_MOL_GELIMAGE_CTRL As String = "agtuicompgelcontrol.agtuicompgel"
    Friend Const PROGID_MOL_RAWDATA_CTRL As String = "agtmolrawdata.molrawdatauicomp"
    Friend Const PROGID_MINIGEL_CTRL As String = "agtuicompminigel.minigel"
    Friend Const PROGID_MOL_RFUI_CTRL As String = "agtuicomprfui.agtrfui"
    Friend Const PROGID_DISPLAY_HTML_CTRL As String = "gartevia.agtdisplayhtml"
    Friend Const PROGID_METHOD_PROPERTIES_CTRL As String = "AgtUICompMethodProps.MethodPropsCtr"
    Friend Const PROGID_RECORDER_CTRL As String = "AgtUICompRecorder.AgtRecorder"

    ' symbols which may be rererenced by ui framework
    Friend Const TALLALOR_UI_FW_MENU_ITEM_ASSAYFILE As Short = 13001S
    Friend Const TALLALOR_UI_FW_MENU_WINDOWS As Short = 22
    Friend Const TALLALOR_UI_FW_MENU_ITEM_OPEN = 8
    Friend Const TALLALOR_UI_FW_MENU_ITEM_SAVE = 9
    Friend Const TALLALOR_UI_FW_MENU_ITEM_SAVEAS = 10
    Friend Const TALLALOR_UI_FW_MENU_ITEM_EXPORT = 11
    Friend Const TALLALOR_UI_FW_MENU_ITEM_PAGESETUP = 12
    Friend Const TALLALOR_UI_FW_MENU_ITEM_PRINT = 29
    Friend Const TALLALOR_UI_FW_MENU_ITEM_CLOSE = 15
    Friend Const TALLALOR_UI_FW_MENU_ITEM_RECENTFILE1 = 37
    Friend Const TALLALOR_UI_FW_MENU_ITEM_IMPORT = 49
    Friend Const TALLALOR_UI_FW_MENU_ITEM_CLOSEALL = 50
    Friend Const TALLALOR_UI_FW_MENU_ITEM_EXPORTTODB = 54
    Friend Const TALLALOR_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE = 72
    Friend Const TALLALOR_UI_FW_MENU_ITEM_UNDO_SAVE = 78
    Friend Const TALLALOR_UI_FW_MENU_ITEM_APPROVE_WF = 79
    Friend Const TALLALOR_UI_FW_MENU_ITEM_REJECT_WF = 80
    Friend Const TALLALOR_UI_FW_MENU_ITEM_REVOKE_WF = 81
    Friend Const TALLALOR_UI_FW_MENU_WORKFLOW = 82

    ' For Generic events
    Friend Const TALLALOR_UI_FW_EVENT_RANGE1_MIN = 1
    Friend Const TALLALOR_UI_FW_EVENT_RANGE1_MAX = 1000
    Friend Const TALLALOR_UI_FW_EVENT_RANGE2_MIN = 1001
    Friend Const TALLALOR_UI_FW_EVENT_RANGE2_MAX = 2000
    Friend Const TALLALOR_UI_FW_EVENT_RANGE3_MIN = 2001
    Friend Const TALLALOR_UI_FW_EVENT_RANGE3_MAX = 3000
    Friend Const TALLALOR_UI_FW_EVENT_RANGE4_MIN = 3001
    Friend Const TALLALOR_UI_FW_EVENT_RANGE4_MAX = 4000
    Friend Const TALLALOR_UI_FW_EVENT_RANGE5_MIN = 4001
    Friend Const TALLALOR_UI_FW_EVENT_RANGE5_MAX = 5001

    ' Not defined in UI Framework Obj Model
    ' Data Manger Picture types
    Friend Const TALLALOR_EXPORT_IMAGE_TYPE_BMP As String = "BMP"
    Friend Const TALLALOR_EXPORT_IMAGE_TYPE_JPEG As String = "JPEG"
    Friend Const TALLALOR_EXPORT_IMAGE_TYPE_TIFF As String = "TIFF"
    Friend Const TALLALOR_EXPORT_IMAGE_TYPE_WMF As String = "WMF"

    ''' <summary>
    ''' With CharSet.Auto the runtime binds to the Unicode form of the function on Windows NT-based
    ''' systems, and the StringBuilder receives the shortened path.
    ''' </summary>
    <DllImport("shlwapi.dll", EntryPoint:="PathCompactPathEx", CharSet:=CharSet.Auto)>
    Public Function PathCompactPathEx(ByVal pszOut As StringBuilder, ByVal szPath As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean
    End Function

    ''' <summary>
    ''' Collects a saved copy of the named band and, depth-first, of every subband reachable from
    ''' its tools, appending each to vntData; abar is late bound, so Bands, Tools, SubBand and Save
    ''' are resolved at run time.
    ''' </summary>
    Friend Sub GetSubBands(ByRef abar As Object, ByVal strBandName As String, ByRef vntData As Object) ' Get the subbands in the menu
        Dim subBand As String
        Dim lCount As Integer

        Try

            ' The first call gets a one-slot array; later calls, including the recursive ones,
            ' grow the same array by one slot and keep its contents.
            If IsNothing(vntData) Then
                ReDim vntData(0)
            Else
                ReDim Preserve vntData(UBound(vntData) + 1)
            End If

            ' The band is saved before its subbands are visited, so parents precede children; for
            ' band A whose tools open B and C, where B opens D, vntData ends as A, B, D, C.
            vntData(UBound(vntData)) = abar.Save(strBandName, "", 2)

            ' loop thru all menu item to find subbands
            For lCount = 0 To (abar.Bands(strBandName).Tools.Count - 1)
                subBand = abar.Bands(strBandName).Tools(lCount).SubBand
                ' Len of an empty SubBand is 0, which converts to False, so only tools that open a
                ' subband are followed.
                If Len(subBand) Then
                    GetSubBands(abar, subBand, vntData)
                End If
            Next

        Catch ex As Exception
            ' Errors are traced, not rethrown; since each recursive call has its own Try, a
            ' failure in a subband stops only that branch, the parent loop goes on with its next
            ' tool, and vntData keeps every slot filled so far.
            Codesite.TraceError(ex.ToString)
        End Try
    End Sub

    Public Sub ShowError(ByRef ex As Exception)
        ' The trace gets the full exception text with its stack, while the user sees only the
        ' message in a modal box with the error icon.
        Codesite.TraceError(ex.ToString)
        MessageBox.Show(ex.Message, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Hand)
    End Sub

    Public Function TruncatePath(ByVal path As String, ByVal length As Integer) As String
        ' One extra character leaves room for the terminating null, which cchMax counts; for
        ' length 20 the buffer holds 21 and the result has at most 20 characters, with parts of
        ' the path replaced by an ellipsis when it is too long.
        Dim sb As New StringBuilder(length + 1)
        PathCompactPathEx(sb, path, length + 1, 0)
        Return sb.ToString
    End Function

    Public Function HasReadOnlyFlag(ByRef path As String) As Boolean
        ' Masks the read-only bit out of the attribute flags; any other attributes set do not
        ' affect the result, and a path that does not exist makes GetAttributes throw.
        Return (File.GetAttributes(path) And FileAttributes.ReadOnly) > 0
    End Function

    ''' <summary>
    ''' Opening with FileShare.None fails with IOException when any other handle is open, and that
    ''' is reported as True. A missing file is not open and is not created. Other exception types
    ''' reach the caller.
    ''' </summary>
    Public Function IsFileOpen(ByRef filePath As String, ByVal mode As FileAccess) As Boolean
        Try
            ' FileShare.None asks for exclusive access, so opening fails while any other handle to
            ' the file is open, and FileMode.Open never creates the file.
            Using stream As New FileStream(filePath, FileMode.Open, mode, FileShare.None)
                Try
                    ' Reading a byte uses the handle once after the open has succeeded; an
                    ' IOException at this point is also reported as True.
                    stream.ReadByte()
                    Return False
                Catch ioEx As IOException
                    Return True
                Finally
                    ' These calls run before the Using block's own Dispose; disposing a FileStream
                    ' a second time does nothing.
                    stream.Close()
                    stream.Dispose()
                End Try
            End Using
        Catch ex As FileNotFoundException
            ' FileNotFoundException derives from IOException, so this clause must stay above the
            ' IOException one; in the other order a missing file would be reported as open.
            Return False
        Catch ex As IOException
            ' A sharing violation from the open arrives here as an IOException, meaning another
            ' handle holds the file.
            Return True
        End Try
    End Function

    Public Function GetFileExtension(ByRef path As String) As String
        ' Path.GetExtension returns the extension with its leading dot, an empty string when there
        ' is none, and Nothing for a Nothing path.
        Dim extension As String = System.IO.Path.GetExtension(path)
        If Not String.IsNullOrEmpty(extension) Then
            ' Drops the dot, so "run.xad" gives "xad"; an empty or Nothing result is returned as
            ' it is, so "README" gives "".
            extension = extension.Substring(1)
        End If
        Return extension
    End Function

    ''' <summary>
    ''' The e-prefixed members are aliases that share the UIFW values, so eRUNNING_FILE and
    ''' UIFW_RUNNING are both 1 and compare equal.
    ''' </summary>
    Friend Enum AgtVespucciRunTypes
        UIFW_RUN_COMPLETED = 3
        UIFW_RUN_ABORTED = 2
        UIFW_RUNNING = 1
        UIFW_NO_RUN = 0
        ' What the recorder is told about the current file.
        eRUNNING_FILE = UIFW_RUNNING
        eSTATIC_FILE = UIFW_NO_RUN
    End Enum

    Friend Enum AgtVespucciDisplayModeTypes
        UIFW_DISPLAY_MODE_SINGLE = 1              ' single trace view
        UIFW_DISPLAY_MODE_GRID = 2                ' multi trace view
        ' The electropherogram's modes: one sample, or the file's grid of samples.
        eELECTRO_SAMPLE = UIFW_DISPLAY_MODE_SINGLE
        eELECTRO_MODE = UIFW_DISPLAY_MODE_GRID
    End Enum

    ''' <summary>
    ''' The events that the framework sends to this context's Update, each the framework event of
    ''' the same meaning, chosen by what its handler does with it.
    ''' </summary>
    Friend Enum AgtVespucciUIFrameworkEventTypes
        ''' <summary>
        ''' Each member takes its number from EventTypes, so an event number received from the
        ''' framework matches both the member here and the EventTypes member it is set from.
        ''' </summary>
        UIFW_TAB_SWITCH_FROM_DOCUMENTVIEW_BAR = EventTypes.eUIFW_EVENT_TAB_SWITCH
        UIFW_FILE_OPEN_HANDLER = EventTypes.eUIFW_EVENT_ADD_FILE_IN_DATACONTEXT
        UIFW_RUN_STATUS = EventTypes.eUIFW_EVENT_SELECT_NODE_IN_CONTEXT
        UIFW_TAB_CHANGE = EventTypes.eUIFW_EVENT_UPDATE_FILE_RUN_STATE
        UIFW_GET_DATA_FILES = EventTypes.eUIFW_EVENT_GET_DATA_FILES_OPEN_IN_DATACONTEXT
        UIFW_GET_DATA_FILE = EventTypes.eUIFW_EVENT_GET_DC_FROM_DATACONTEXT
        UIFW_DISPLAY_MODE_CHANGE = EventTypes.eUIFW_EVENT_DISPLAYMODE_CHANGED
        UIFW_MENU_WIN_LIST = EventTypes.eUIFW_EVENT_WINDOWS_LIST
        UIFW_GET_FILE_SERVER_PATH = EventTypes.eUIFW_EVENT_CURRENT_KEY
        UIFW_OPEN_FILE_BY_ASSAY = EventTypes.eUIFW_EVENT_CURRENT_OBJECT
        UIFW_TAB_IMPORT = EventTypes.eUIFW_EVENT_SILENT_IMPORT
        UIFW_TAB_PRINT = EventTypes.eUIFW_EVENT_SILENT_PRINT
        UIFW_TAB_EXPORT = EventTypes.eUIFW_EVENT_SILENT_EXPORT
        UIFW_MODE_SINGLE_LAYOUT = EventTypes.eUIFW_EVENT_INVOKE_UICOMP_ELECTROPHERGRAM
        UIFW_NODE_SELECTION_BEGIN = EventTypes.eUIFW_EVENT_OVERLAY_SAMPLE_ADD
        UIFW_NODE_SELECTION_END = EventTypes.eUIFW_EVENT_OVERLAY_SAMPLE_REMOVE
        UIFW_SELECTION_OVERLAY_RESET = EventTypes.eUIFW_EVENT_OVERLAY_ALL_SAMPLES
        UIFW_DISABLE_OVERLAY_ACTION = EventTypes.eUIFW_EVENT_OVERLAY_DISABLE_ALL
        UIFW_CMD_ROLLBACK = EventTypes.eUIFW_EVENT_CANCEL_CLICKED
        UIFW_MENU_SAMPLEINFO_CHANGE = EventTypes.eUIFW_EVENT_SAMPLE_INFO_CHANGED
        UIFW_MENU_CLICK = EventTypes.eUIFW_EVENT_MENU_ITEM_CLICKED
        UIFW_SAMPLE_CHANGE = EventTypes.eUIFW_EVENT_SAMPLE_CHANGED
        UIFW_OPEN_FILE_UTILITY = EventTypes.eUIFW_EVENT_MENU_BAND_OPEN
        UIFW_GET_FILE_STATE = EventTypes.eUIFW_EVENT_IS_DIRTY
        UIFW_CMD_GET_OPTIONS = EventTypes.eUIFW_EVENT_VIEW_SETPOINTS
    End Enum

    ''' <summary>
    ''' The sample views: the electropherogram (chart) and the result flagging (summary) tabs.
    ''' </summary>
    Friend Enum AssayView
        eChartCtrl = 4
        eResultSum = 5
    End Enum

    ' Dirty state of the document tabs (ResetDirtyTabs), sent with the framework's dirty-tab event.
    Friend Const eUIFW_SetState As Integer = EventTypes.eUIFW_EVENT_SET_CURRENT_TAB_DIRTY
    Friend Const eDirtyTab_UI As Short = 0
    Friend Const eDirtyTab_Audit As Short = 1

    ' The export's wait cursor: the UI is locked as for a print or export.
    Friend Const NULL_IFW_PTR As Integer = 0
    Friend Const eUIFW_SaveCancelCursor As Integer = EventTypes.eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT
    Friend Const eUIFW_RestoreCursor As Integer = EventTypes.eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT

    ' Log books of the export callback's LogEvent.
    Friend Const eLogBook_All As Short = 0
    Friend Const eLogBook_LogBook As Short = 1
    Friend Const eLogBook_Method As Short = 2

    ' Keys of the assay setpoint tables that the report counts.
    Friend Const INTEGRATION As String = "Integration"
    Friend Const SAVITZKY_GOLAY As String = "SavitzkyGolay"
    Friend Const FRAGMENT As String = "Fragment"

    ' An enumeration representing Event types from UI Framework
    Friend Enum EventTypes
        ''' <summary>
        ''' Values are grouped by thousands to match the RANGE constants; numbers missing inside a
        ''' group, such as 2004, 2014, 2026, 2027 and 4008, have no member here.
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

        eUIFW_EVENT_ADD_FILE_IN_DATACONTEXT = 1002
        eUIFW_EVENT_SELECT_NODE_IN_CONTEXT = 1003
        eUIFW_EVENT_UPDATE_FILE_RUN_STATE = 1004
        eUIFW_EVENT_END_OF_RUN_DIALOG_SHOWN = 1005
        eUIFW_EVENT_FILE_OPEN_IN_INSTCONTEXT = 1006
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

        eUIFW_EVENT_DISPLAYMODE_CHANGED = 2001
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

        eUIFW_EVENT_SETPOINTS_UPDATED = 3001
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

        eUIFW_EVENT_SAMPLE_INFO_CHANGED = 4001
        eUIFW_EVENT_MENU_ITEM_CLICKED = 4002
        eUIFW_EVENT_SAMPLE_CHANGED = 4003
        eUIFW_EVENT_MENU_BAND_OPEN = 4004
        eUIFW_EVENT_IS_DIRTY = 4005
        eUIFW_EVENT_EMERGENCY_USER_SWITCH = 4006
        eUIFW_EVENT_VIEW_SETPOINTS = 4007
        ' 8 & 9 is already used
        eUIFW_EVENT_AFTER_LOCK_UI = 4009
        eUIFW_EVENT_BEFORE_UNLOCK_UI = 4010
        eUIFW_EVENT_BEFORE_LEAVING_MAIN = 4011
    End Enum

End Module
