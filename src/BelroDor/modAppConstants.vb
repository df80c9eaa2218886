' Shared module-level definitions for the instrument-context code: enums of run states and
' numbered event codes, a trace object with an error reporter built on it, helpers for paths,
' folders, dates, menu bands and processes, and constants for images, control ProgIDs, menu keys
' and help IDs. Module members are reachable unqualified from anywhere in the project. The only
' state is the single Codesite trace object, which ShowError depends on. TruncatePath depends on
' the PathCompactPathEx declaration, and the other helpers stand alone and can be called in any
' order.
Imports Agilent.Bioanalyzer.Diagnostics
Imports System.Text


Module modAppConstants
#Region "General"

    ''' <summary>
    ''' Members are listed from 3 down to 0, but each value is explicit, so callers see the numeric
    ''' code rather than the declaration order.
    ''' </summary>
    Public Enum AgtVespucciRunTypes
        UIFW_RUN_COMPLETED = 3
        UIFW_RUN_ABORTED = 2
        UIFW_RUNNING = 1
        UIFW_NO_RUN = 0
    End Enum

    ''' <summary>
    ''' Codes fall in blocks 0-13, 1002-1018, 2001-2029, 3001-3039 and 4001-4011, with unassigned
    ''' gaps such as 2014. Every value is explicit, so adding a member
    ''' shifts no other code.
    ''' </summary>
    Public Enum AgtVespucciEventTypes
        ''' <summary>
        ''' Zero is the enum's default, so an uninitialized AgtVespucciEventTypes variable reads as
        ''' UNSPECIFIED.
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
        ''' The 1000 block starts at 1002, and no member uses 1001.
        ''' </summary>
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
        eUIFW_EVENT_DOUBLE_CLICK_PROFILE_FILE = 2004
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
        eUIFW_EVENT_GET_INSTRUMENTCONTEXT_COOKIE = 2026
        eUIFW_EVENT_REFRESH_INSTRUMENT_LIST = 2027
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
        ''' <summary>
        ''' LICENSEINFO_CHANGED (3025) and LICENSE_INFO_CHANGED (2024) are separate members with
        ''' different codes, so a comparison against one never matches the other.
        ''' </summary>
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
        eUIFW_EVENT_STOP_ALL_INSTRUMENTS = 4008
        eUIFW_EVENT_AFTER_LOCK_UI = 4009
        eUIFW_EVENT_BEFORE_UNLOCK_UI = 4010
        eUIFW_EVENT_BEFORE_LEAVING_MAIN = 4011
    End Enum

#End Region

#Region "Codesite"

    ''' <summary>
    ''' Integrates Bioanalyzer.codesite logging
    ''' </summary>
    Public Codesite As New CodesiteTrace("Instrument Context", Color.YellowGreen)

    ''' <summary>
    ''' Error handler
    ''' </summary>
    ''' <param name="ex">Exception</param>
    ''' <remarks></remarks>
    Public Sub ShowError(ByRef ex As Exception)
        ' ToString writes the exception type, message and stack trace, including inner exceptions,
        ' to the trace, while the user sees only Message; ex is never reassigned despite being
        ' ByRef.
        Codesite.TraceError(ex.ToString)
        MessageBox.Show(ex.Message, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

#End Region

#Region "Utilities"

    ''' <summary>
    ''' Auto lets the runtime pick the ANSI or Unicode entry point. pszOut is an output buffer the
    ''' caller must size, because cchMax tells the API how many characters, counting the terminating
    ''' null, it may write there.
    ''' </summary>
    Declare Auto Function PathCompactPathEx Lib "shlwapi.dll" (ByVal pszOut As StringBuilder, ByVal szPath As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean

    ''' <summary>
    ''' cchMax counts the terminating null, so passing length + 1 keeps the visible result at most
    ''' length characters. For example, length 30 gives a 31-character buffer, and a longer path
    ''' comes back shortened with an ellipsis to fit. The API's Boolean result is not checked, and
    ''' dwFlags is passed as 0.
    ''' </summary>
    Public Function TruncatePath(ByVal path As String, ByVal length As Integer) As String
        Dim sb As New StringBuilder(length + 1)
        PathCompactPathEx(sb, path, length + 1, 0)
        Return sb.ToString()
    End Function

    ''' <summary>
    ''' Returns the file extension without the period
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetFileExtension(ByRef path As String) As String
        ' GetExtension includes the leading period, for example ".txt" for "notes.txt". It returns
        ' an empty string when there is no extension and Nothing for a Nothing path, and only a
        ' non-empty result is trimmed, so those two cases pass through unchanged.
        Dim extension As String = System.IO.Path.GetExtension(path)
        If Not String.IsNullOrEmpty(extension) Then
            extension = extension.Substring(1)
        End If
        Return extension
    End Function

    ''' <summary>
    ''' Computes the size of folder, in bytes
    ''' </summary>
    ''' <param name="path"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FolderSize(ByRef path As String) As Long
        Dim files() As String
        ' Only files directly in the folder are counted, and subfolders are not walked. GetFiles
        ' throws if the path does not exist, and an empty folder yields 0.
        files = System.IO.Directory.GetFiles(path)

        Dim file As String
        Dim info As System.IO.FileInfo
        Dim totalSize As Long = 0

        For Each file In files
            info = New System.IO.FileInfo(file)
            ' Summing into a Long keeps totals above the Integer range, such as folders over 2 GB,
            ' from overflowing.
            totalSize += info.Length
        Next
        Return totalSize
    End Function

    ''' <summary>
    ''' Formats the datetime in a ISO 8601 format with the DateTime char between the date and the time
    ''' </summary>
    ''' <param name="value">The value to convert.</param>
    ''' <returns>The string representation of the value in XML style.</returns>
    ''' <remarks>Useful in saving date time string to XML documents.</remarks>
    Public Function ToXmlDateTimeString(ByVal value As DateTime) As String
        ' A throwaway MSXML 4 document supplies the typed-value conversion. The node is never
        ' attached to it and serves only to format the value.
        Dim doc As Interop.msxml4.DOMDocument40 = New Interop.msxml4.DOMDocument40Class()
        doc.preserveWhiteSpace = True
        Dim tmpNode As Interop.msxml4.IXMLDOMNode = doc.createNode(Interop.msxml4.DOMNodeType.NODE_ELEMENT, "DATETIME", "")
        ' Setting dataType before assigning nodeTypedValue makes MSXML hold the value as an XML
        ' dateTime. Its text is then the ISO 8601 form rather than a locale-formatted string.
        tmpNode.dataType = "dateTime"
        tmpNode.nodeTypedValue = value
        Return tmpNode.text
    End Function

    ''' <summary>
    ''' Collects, depth first, the saved form of the named band and of every band reachable through
    ''' its tools' SubBand names. vntData must be Nothing on the first call or an existing array,
    ''' and each call grows it by one with ReDim Preserve, so a parent comes before its sub-bands.
    ''' Example: band Main with a tool whose SubBand is File, which in turn names Recent, yields
    ''' three entries: Main, File, Recent. abar is late bound, so a missing member fails only at run
    ''' time.
    ''' </summary>
    Public Sub GetSubBands(ByRef abar As Object, ByVal strBandName As String, ByRef vntData As Object)
        ' Is this the first time we are called?
        If IsNothing(vntData) Then
            ReDim vntData(0)
        Else
            ReDim Preserve vntData(UBound(vntData) + 1)
        End If
        vntData(UBound(vntData)) = abar.Save(strBandName, "", 2)

        Dim i As Integer
        Dim strSubBand As String
        With abar.Bands(strBandName)
            For i = 0 To .Tools.Count - 1
                strSubBand = abar.Bands(strBandName).Tools(i).SubBand
                ' A tool with an empty SubBand is a leaf and is not followed.
                If strSubBand <> "" Then
                    GetSubBands(abar, strSubBand, vntData)
                End If
            Next
        End With
    End Sub
    ''' <summary>
    ''' Look up the list of running processes for a particular process id
    ''' </summary>
    ''' <param name="lPID">The PID for which to search. Required.</param>
    ''' <returns>Boolean</returns>
    ''' <remarks></remarks>
    Public Function IsProcessRunnningByPID(ByVal lPID As Integer) As Boolean
        ' Scans every running process and stops at the first Id match. A PID that matches none of
        ' them, including one whose process has already exited, gives False.
        Dim ProcessFound As Boolean = False
        For Each p As Process In System.Diagnostics.Process.GetProcesses()
            If lPID = p.Id Then
                ProcessFound = True
                Exit For
            End If
        Next
        Return ProcessFound
    End Function
#End Region

#Region "Windows API Defines"
    'Bitmap information
    Public Const Image_lidopen As Short = 0
    ''' <summary>
    ''' Together with Image_lidopen at 0, these run consecutively from 0 to 13 with no gaps.
    ''' </summary>
    Public Const Image_dnachip As Short = 1
    Public Const Image_cellchip As Short = 2
    Public Const Image_offline As Short = 3
    Public Const Image_online As Short = 4
    Public Const Image_Inst As Short = 5
    Public Const Image_warning As Short = 6
    Public Const Image_error As Short = 7
    Public Const Image_runcomplete As Short = 8
    Public Const Image_proteinchip As Short = 9
    Public Const Image_rnachip As Short = 10
    Public Const Image_rootnode As Short = 11
    Public Const Image_diversilabchip As Short = 12
    Public Const Image_lipidchip As Short = 13

    'ProgIDs for instrument context-related controls.
    Public Const PROGID_LOGBOOK_CTRL = "agtuicomplogbook.agtlogbook"

    'The Multi and Single Instrument Control IDs have different meanings.
    Public Const PROGID_MULTI_INSTRUMENT_CTRL = "agtuicompmultiinstrument.agtmultiinst"
    Public Const PROGID_SINGLE_INSTRUMENT_CTRL = "agtuicompsingleinstrument.agtsingleinst"

    Public Const PROGID_INSTRUMENT_DIAGNOSIS_CTRL = "agtuicompinstrdiag.agtinstrdiag"

    'Menu keys for file/session
    Public Const AGT_UI_FW_MENU_ITEM_ASSAYFILE As Short = 13001
    Public Const AGT_UI_FW_MENU_ITEM_ASSAYS = 13
    Public Const AGT_UI_FW_MENU_ITEM_OPEN = 8
    Public Const AGT_UI_FW_MENU_ITEM_PRINT = 29
    Public Const AGT_UI_FW_MENU_ITEM_START = 1751
    Public Const AGT_UI_FW_MENU_ITEM_RECENTFILE1 = 37
    Public Const AGT_UI_FW_MENU_ITEM_REGISTRATION = 55

    'Context-sensitive help IDs for this project: 
    'Prefix: IDH_
    Public Const NO_CONNECTION As Integer = 0
    Public Const IDH_INSTRUMENT_CONTEXT_GENERAL = 700000000
    Public Const IDH_LOGBOOK_RUN_LOGBOOK = 500010010
    Public Const IDH_ERROR_BASE_HELP_ID = 1000000000

#End Region

End Module
