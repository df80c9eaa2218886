' Holds the constants the method context shares with its host framework (setting key and folder
' names, help pages and IDs, component ProgIDs, menu IDs, and numeric event and display-mode
' codes), plus small file and path helpers. Codesite is the only module variable, and ShowError
' writes to it before showing a message box. IsFileOpen and HasReadOnlyFlag probe an existing file
' without changing it. GetSubBands walks a late-bound band object recursively, appending one saved
' entry per band to a caller-held array.
Option Explicit On

Imports System.IO
Imports System.Text

Module modAppConstants
  ''' <summary>
  ''' Every routine here shares this trace; ShowError sends it the full exception text with stack
  ''' trace, while the user sees only the message.
  ''' </summary>
  Public Codesite As New Agilent.Bioanalyzer.Diagnostics.CodesiteTrace("Method Context", Drawing.Color.MediumOrchid)

  Public Const REGVAL_SZ_INST_CONTEXT_OPEN_FILE_PATH As String = "InstContextOpenFilePath"
  Public Const REGVAL_STR_RECENT_ASSAY As String = "RecentAssay"
  Public Const REGVAL_SZ_APP_STYLE_SHEET As String = "AppStyleSheet"
  Public Const REGVAL_STR_DATAFILEFORMAT As String = "DataFileFormat"
  Public Const REGVAL_STR_RECENTFILE As String = "RecentFile"
  Public Const REGVAL_SZ_IMPORT_FILE_PATH As String = "ImportFilePath"
  Public Const REGVAL_STR_HELP As String = "Help"
  Public Const DATAFILES_PATH As String = "Data"
  Public Const LOGFILE_PATH = "Log"
  Public Const REGVAL_STR_INSTALLDIRECTORY As String = "InstallDirectory"
  Public Const CONFIGURATION_PATH As String = "Configuration"
  Public Const METHOD_CONTEXT_HELP_PAGE = "Method_Context_Help_Page.htm"
  Public Const ASSAY_CONTEXT_HELP_PAGE = "Assay_Context_Help_Page.htm"
  Public Const ASSAYFILES_PATH As String = "Assays"
  Public Const METHODFILES_PATH As String = "Method"

  'Help IDs for Method and Assay context window
  Public Const IDH_UI_FRAMEWORK_METHOD_CONTEXT As Integer = 100020050
  Public Const IDH_UI_FRAMEWORK_ASSAY_CONTEXT As Integer = 100020055

  Public Const IDH_LOGBOOK_GENERAL As Integer = 500000000

  Public Const IDH_UI_FRAMEWORK_2100_EXPERT_CLOSE_DIALOG As Integer = 100090020

  ''' <summary>
  ''' These COM ProgIDs create the hosted components by name; ProgID lookup ignores case, so the
  ''' mixed-case entry below resolves like the others.
  ''' </summary>
  Public Const PROGID_ASSAYPROPERTY_CTRL As String = "agtuicompassayprop.agtassayproperties"
  Public Const PROGID_CEL_DOTPLOT_CTRL As String = "agtuicompdotplot.agtdotplot"
  Public Const PROGID_CEL_HISTOGRAM_CTRL As String = "agtuicomphistogram.agthistogram"
  Public Const PROGID_CEL_RAWDATA_CTRL As String = "agtuicomprawdata.agtrawdata"
  Public Const PROGID_CHIPIMAGE_CTRL As String = "agtuicompchipimage.agtchipimage"
  Public Const PROGID_CHIPSUMMARY_CTRL As String = "agtuicompchipsummary.agtchipsummary"
  Public Const PROGID_LOGBOOK_CTRL As String = "agtuicomplogbook.agtlogbook"
  Public Const PROGID_MOL_ELECTROPHEROGRAM_CTRL As String = "agtuicompelectropherogram.agtuicompepg"
  Public Const PROGID_MOL_GELIMAGE_CTRL As String = "agtuicompgelcontrol.agtuicompgel"
  Public Const PROGID_MINIGEL_CTRL As String = "agtuicompminigel.minigel"
  Public Const PROGID_MOL_RFUI_CTRL As String = "agtuicomprfui.agtrfui"
  Public Const PROGID_DISPLAY_HTML_CTRL As String = "gartevia.agtdisplayhtml" 'HTML Component
  Public Const PROGID_METHOD_PROPERTIES_CTRL = "AgtUICompMethodProps.MethodPropsCtr"

  Public Const AGT_UI_FW_MENU_ITEM_ASSAYFILE As Short = 13001

  Public Const AGT_UI_FW_MENU_WINDOWS As Short = 22

  Public Const AGT_UI_FW_MENU_ITEM_OPEN As Integer = 8
  Public Const AGT_UI_FW_MENU_ITEM_SAVE As Integer = 9
  Public Const AGT_UI_FW_MENU_ITEM_SAVEAS As Integer = 10
  Public Const AGT_UI_FW_MENU_ITEM_EXPORT As Integer = 11
  Public Const AGT_UI_FW_MENU_ITEM_PAGESETUP As Integer = 12
  Public Const AGT_UI_FW_MENU_ITEM_PRINT As Integer = 29
  Public Const AGT_UI_FW_MENU_ITEM_CLOSE As Integer = 15
  Public Const AGT_UI_FW_MENU_ITEM_RECENTFILE1 As Integer = 37
  Public Const AGT_UI_FW_MENU_ITEM_IMPORT As Integer = 49
  Public Const AGT_UI_FW_MENU_ITEM_CLOSEALL As Integer = 50
  Public Const AGT_UI_FW_MENU_ITEM_EXPORTTODB As Integer = 54
  Public Const AGT_UI_FW_MENU_ITEM_SAVESELECTEDSAMPLE As Integer = 72
  Public Const AGT_UI_FW_MENU_ITEM_UNDO_SAVE As Integer = 78

  'Enum for Event types that can be fired from the UI Framework side that can be sub
  Public Enum AgtVespucciEventTypes
    ''' <summary>
    ''' Values are explicit and not contiguous (there is no 5 or 10), so members are matched by
    ''' number and a new one needs an unused value.
    ''' </summary>
    eUIFW_EVENT_TAB_SWITCH = 1
    eUIFW_EVENT_SET_TAB_CAPTION = 2
    eUIFW_EVENT_SET_CURRENT_TAB = 3
    eUIFW_EVENT_HIDE_TAB = 4
    eUIFW_EVENT_SHOW_TAB = 6
    eUIFW_EVENT_SET_APP_CAPTION = 7
    eUIFW_EVENT_SET_CURRENT_TAB_DIRTY = 8
    eUIFW_EVENT_ENABLE_TAB = 9
    eUIFW_EVENT_ENABLE_OR_DISABLE_MAIN_MENU = 11

    eUIFW_EVENT_UPDATE_KEY_IN_UICOMPONENTS = 1008
    eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT = 1009
    eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT = 1010
    eUIFW_EVENT_ADD_ASSAY_IN_METHOD_CONTEXT = 1015
    ' Sent to the app context with {False, True} when the current file changes.
    eUIFW_EVENT_SET_COMPARISON_CONTEXT_MODE = 1019

    eUIFW_EVENT_DISPLAYMODE_CHANGED = 2001
    eUIFW_EVENT_WINDOWS_LIST = 2008
    eUIFW_EVENT_CURRENT_KEY = 2011
    eUIFW_EVENT_CURRENT_OBJECT = 2012
    eUIFW_EVENT_SILENT_IMPORT = 2017
    eUIFW_EVENT_SILENT_PRINT = 2018
    eUIFW_EVENT_SILENT_EXPORT = 2019
    eUIFW_EVENT_CLOSING_FILE = 2029

    eUIFW_EVENT_GET_IMAGES_FOR_PRINT = 3007
    eUIFW_EVENT_GET_TABLE_FOR_PRINT = 3009
    eUIFW_EVENT_EXPORT_IMAGES = 3011
    eUIFW_EVENT_IS_COMPARISON_CONTEXT = 3016
    eUIFW_EVENT_OVERLAY_SAMPLE_ADD = 3017
    eUIFW_EVENT_OVERLAY_SAMPLE_REMOVE = 3018

    eUIFW_EVENT_DISPLAY_HTML_PAGE = 3024

    eUIFW_EVENT_CHANGES_ROLLEDBACK = 3032
    eUIFW_EVENT_APPLY_CLICKED = 3033
    eUIFW_EVENT_CHANGES_COMMITTED = 3034
    eUIFW_EVENT_CANCEL_CLICKED = 3035

    eUIFW_EVENT_SAMPLE_INFO_CHANGED = 4001
    eUIFW_EVENT_MENU_ITEM_CLICKED = 4002
    eUIFW_EVENT_SAMPLE_CHANGED = 4003
    eUIFW_EVENT_IS_DIRTY = 4005
    eUIFW_EVENT_EMERGENCY_USER_SWITCH = 4006
    ' The framework's lock and unlock of its UI around a message box (the other contexts' 4009, 4010).
    eUIFW_EVENT_MSGBOX_OPEN = 4009
    eUIFW_EVENT_MSGBOX_CLOSE = 4010
  End Enum

  Public Enum AgtVespucciDisplayModeTypes
    UIFW_DISPLAY_MODE_SINGLE = 1
    UIFW_DISPLAY_MODE_GRID = 2
  End Enum

  ''' <summary>
  ''' A Nothing argument throws on ToString before anything is logged or shown.
  ''' </summary>
  Public Sub ShowError(ByRef ex As Exception)
    Codesite.TraceError(ex.ToString())

    MessageBox.Show(ex.Message, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
  End Sub

  Function TruncatePath(ByVal path As String, ByVal length As Integer) As String
    ' Capacity and cchMax are length + 1 because the count includes the terminating null: for
    ' length 30 the API gets 31 slots and returns at most 30 characters, with the middle of a
    ' longer path replaced by an ellipsis.
    Dim truncatedPath As New StringBuilder(length + 1)
    PathCompactPathEx(truncatedPath, path, length + 1, 0)
    Return truncatedPath.ToString()
  End Function

  Declare Auto Function PathCompactPathEx Lib "shlwapi.dll" ( _
      ByVal pszOut As StringBuilder, ByVal szPath As String, _
      ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean

  Public Function GetFileExtension(ByRef path As String) As String
    ' GetExtension keeps the dot, so "run.xad" gives ".xad" and then "xad"; only the last dot
    ' counts, so "a.tar.gz" gives "gz". An empty result, or Nothing for a Nothing path, skips
    ' Substring and is returned as is.
    Dim szExt As String = System.IO.Path.GetExtension(path)

    If Not String.IsNullOrEmpty(szExt) Then
      szExt = szExt.Substring(1)  ' Remove '.'
    End If

    GetFileExtension = szExt
  End Function


  Public Function HasReadOnlyFlag(ByRef path As String) As Boolean
    Dim attributes As System.IO.FileAttributes
    ' GetAttributes throws if the path does not exist. The And keeps only the ReadOnly bit, so
    ' other attributes set alongside it do not affect the result.
    attributes = File.GetAttributes(path)
    Dim isReadOnly As Integer
    isReadOnly = attributes And System.IO.FileAttributes.ReadOnly
    Return isReadOnly > 0
  End Function
 
  ''' <summary>
  ''' True when the file cannot be opened exclusively. A missing file is not open and is not
  ''' created. ReadByte on an empty file returns -1 without throwing, so that file is reported as
  ''' not open.
  ''' </summary>
  Public Function IsFileOpen(ByRef filePath As String) As Boolean
    Try
      ' FileShare.None demands exclusive access, so the open itself throws IOException when
      ' another handle holds the file, which is the main way a file counts as open.
      Using stream = New FileStream(filePath, FileMode.Open, FileAccess.Read, FileShare.None)
        Try
          ' This read is a second probe: an IOException during it also counts as open.
          stream.ReadByte()
          Return False
        Catch exp As IOException
          Return True
        Finally
          stream.Close()
          stream.Dispose()
        End Try
      End Using
    Catch exp As FileNotFoundException
      ' FileNotFoundException derives from IOException, so this catch must stay ahead of the
      ' general one or a missing file would count as open.
      Return False
    Catch exp As IOException
      Return True
    End Try
  End Function

  Public Sub GetSubBands(ByRef abar As Object, ByVal strBandName As String, ByRef vntData As Object)

    Dim strTempName As String
    Dim intCount As Integer

    ' A Nothing array starts with one slot, otherwise ReDim Preserve adds one, so each call
    ' appends one entry; ByRef makes every recursion level share the caller's array.
    If IsNothing(vntData) Then
      ReDim vntData(0)
    Else
      ReDim Preserve vntData(UBound(vntData) + 1)
    End If

    ' Each band is saved before its sub-bands, giving depth-first pre-order: a band Main whose
    ' tools name sub-bands File and Edit, neither with sub-bands of its own, yields saves in the
    ' order Main, File, Edit. A sub-band named by several tools is saved once per reference.
    vntData(UBound(vntData)) = abar.Save(strBandName, "", 2)
    For intCount = 0 To (abar.Bands(strBandName).Tools.Count - 1)
      strTempName = abar.Bands(strBandName).Tools(intCount).SubBand
      If Len(strTempName) <> 0 Then
        GetSubBands(abar, strTempName, vntData)
      End If
    Next

  End Sub

End Module
