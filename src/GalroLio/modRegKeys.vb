' Gathers the constants used to work with the Windows registry and to find files: the Win32 read
' access mask, error codes and value-type numbers, a SECURITY_ATTRIBUTES layout, relative folder
' and help-page names, and a long list of registry value names. Every member is a compile-time
' Const, an enum or a structure, so the module holds no state and needs no call order. A registry
' lookup matches each constant's string, not its identifier. Renaming a constant is therefore
' harmless, while editing its string moves the setting to a new value name and leaves any stored
' data behind. Many names follow fixed patterns that concatenation can rebuild, such as numbered
' recent-file slots and export names mirrored with an Autoexport part.
Option Strict Off
Option Explicit On

''' <summary>
''' Members of a Module are shared and can be used by bare name anywhere in the assembly, and Friend
''' keeps them out of other assemblies. VB copies each Const value into the code that uses it at
''' compile time, so a changed string only takes effect once that code is rebuilt.
''' </summary>
Module modRegKeys

    '*******************************************************
    '***ATI related keys replicated due to configurable REG*
    '*******************************************************
    Friend Const KEY_READ As Integer = &H20019
    ''' <summary>
    ''' KEY_READ above, &amp;H20019, is the standard Win32 read mask: &amp;H20000 for read-control
    ''' rights, plus 1 to query values, 8 to enumerate subkeys and &amp;H10 to ask for change
    ''' notification. A key opened with it can be read and listed but not written. ERROR_SUCCESS, 0,
    ''' is what the Win32 registry functions return on success, and any other return is a Win32
    ''' error code such as those that follow.
    ''' </summary>
    Friend Const ERROR_SUCCESS As Short = 0
    ''' <summary>
    ''' Code 5 comes back when the key's security does not grant the rights asked for, for example a
    ''' write request against a key that only allows reading.
    ''' </summary>
    Friend Const ERROR_ACCESS_DENIED As Short = 5
    ''' <summary>
    ''' Code 13 is the general Win32 invalid-data error, kept here beside the other registry return
    ''' codes so callers can compare a return value against it by name.
    ''' </summary>
    Friend Const ERROR_INVALID_DATA As Short = 13
    ''' <summary>
    ''' Code 234 means the buffer passed to a query or enumeration was too small. The Win32 query
    ''' functions then report the size needed, so the usual pattern is to grow the buffer to that
    ''' size and call again.
    ''' </summary>
    Friend Const ERROR_MORE_DATA As Short = 234
    ''' <summary>
    ''' Code 259 marks the end of an enumeration. The enumerating functions return it once the index
    ''' passes the last subkey or value, so a loop counting an index up from 0 stops on it rather
    ''' than treating it as a failure.
    ''' </summary>
    Friend Const ERROR_NO_MORE_ITEMS As Short = 259
    ''' <summary>
    ''' Type 2 is the standard Win32 number for a string that may hold unexpanded
    ''' environment-variable references such as %SystemRoot%. It is declared as a Short outside
    ''' REG_VALUETYPE, so a Select Case over that enum's members alone does not match it.
    ''' </summary>
    Friend Const REG_EXPAND_SZ As Short = 2
    ''' <summary>
    ''' Type 7 is the standard Win32 number for a list of null-terminated strings closed by an empty
    ''' string. Like type 2, it sits outside the enum below.
    ''' </summary>
    Friend Const REG_MULTI_SZ As Short = 7

    ''' <summary>
    ''' Holds the standard Win32 type numbers for a plain string (1), raw bytes (3) and a 32-bit
    ''' number (4), plus one sentinel. The enum's underlying type is Integer, so a Short type
    ''' constant from above compares against it by widening.
    ''' </summary>
    Friend Enum REG_VALUETYPE
        ''' <summary>
        ''' -1 lies outside the non-negative type numbers Windows uses, so it cannot be confused
        ''' with any type a registry query reports.
        ''' </summary>
        REG_NOTYPE = (-1)
        REG_SZ = 1
        REG_BINARY = 3
        ''' <summary>
        ''' A DWORD value is four bytes and fits an Integer. Identifiers below that contain DW sit
        ''' next to comments calling them DWORD values.
        ''' </summary>
        REG_DWORD = 4
    End Enum

    ''' <summary>
    ''' Mirrors the three fields of the Win32 SECURITY_ATTRIBUTES structure in their native order.
    ''' Three Integers make it 12 bytes, and by Win32 convention nLength is set to that byte size
    ''' before the structure is passed to a create call.
    ''' </summary>
    Friend Structure SECURITY_ATTRIBUTES
        Public nLength As Integer
        ''' <summary>
        ''' The descriptor pointer is held in a 4-byte Integer. Passing 0 gives a null descriptor,
        ''' and Windows then applies the default security taken from the caller's access token.
        ''' </summary>
        Public lpSecurityDescriptor As Integer
        ''' <summary>
        ''' A nonzero value lets child processes inherit a handle created with this structure; 0
        ''' prevents it.
        ''' </summary>
        Public bInheritHandle As Integer
    End Structure

    '  Subkeys under SHCONTROLS.VESPUCCI :  These are to hold setup specific information...
    '          INSTALLDIRECTORY        - Root directory of the application
    '          APPNAME                 - Specifies the Application Name (String Value)
    '          VERSION                 - Specifies the Version (String Value)
    '          HELP                    - Specifies the path of the chm file (String value)
    ' ********************************************************************************************************************************************************************
    '  The following keys are valid relative PATH's.. 
    '  They will be appended to the INSTALLDIRECTORY path
    ' *********************************************************************************************************************************************************************
    Friend Const DATAFILES_PATH As String = "Data"
    ''' <summary>
    ''' Each folder name here is bare, with no leading or trailing backslash, so whatever joins it
    ''' to the install directory must supply the separator. The install folder plus a backslash plus
    ''' Log gives &lt;install&gt;\Log.
    ''' </summary>
    Friend Const LOGFILE_PATH As String = "Log"
    Friend Const PACKETFILES_PATH As String = "Packets"
    Friend Const DIAGNOSIS_PATH As String = "Diagnosis"
    Friend Const CONFIGURATION_PATH As String = "Configuration"
    ''' <summary>
    ''' Windows paths ignore case by default, so the lower-case plugins names the same folder as
    ''' Plugins would. ANALYSIS_PLUGIN_PATH below is a child of this folder, so renaming one means
    ''' renaming the other.
    ''' </summary>
    Friend Const PLUGIN_PATH As String = "plugins"
    ''' <summary>
    ''' Unlike its neighbours, this name contains a backslash and so spans two folder levels; joined
    ''' to an install folder it gives &lt;install&gt;\plugins\analysis.
    ''' </summary>
    Friend Const ANALYSIS_PLUGIN_PATH As String = "plugins\analysis"

    ' Integrated Help page Constants
    Friend Const METHOD_CONTEXT_HELP_PAGE As String = "Method_Context_Help_Page.htm"
    ''' <summary>
    ''' The help pages are bare file names with the .htm extension and no folder, so each has to be
    ''' resolved against a help location before it can be opened.
    ''' </summary>
    Friend Const DATA_CONTEXT_HELP_PAGE As String = "Data_Context_Help_Page.htm"
    Friend Const VALIDATION_CONTEXT_HELP_PAGE As String = "Validation_Context_Help_Page.htm"
    Friend Const COMPARISON_CONTEXT_HELP_PAGE As String = "Comparison_Context_Help_Page.htm"

    ''' <summary>
    ''' Follows the same bare-file-name form as the four help pages above, so the same resolution
    ''' step applies to it.
    ''' </summary>
    Friend Const ASSAY_CONTEXT_HELP_PAGE As String = "Assay_Context_Help_Page.htm"


    ''' <summary>
    ''' These are more relative folder names, for assay, method and demo files. They follow the same
    ''' no-separator rule as the Data and Log group above.
    ''' </summary>
    Friend Const ASSAYFILES_PATH As String = "Assays"
    Friend Const METHODFILES_PATH As String = "Method"
    ''' <summary>
    ''' Demo Templates contains a space, so a joined path passed through a command line must be
    ''' quoted. The two demo folder names differ in both wording and case, and case alone would not
    ''' tell them apart on a default Windows file system.
    ''' </summary>
    Friend Const SECURE_DEMOFILES_PATH As String = "Demo Templates"
    Friend Const NON_SECURE_DEMOFILES_PATH As String = "demo"

    ' ********************************************************************************************************************************************************************
    '  Vespucci  Setup Specific Values -                          (String Value)
    ' ********************************************************************************************************************************************************************
    Friend Const REGVAL_STR_INSTALLDIRECTORY As String = "InstallDirectory"
    ''' <summary>
    ''' These are value names, not the data. InstallDirectory is the name whose string data is the
    ''' root folder that the relative folder names above are joined to. AppName and Version sit
    ''' beside it in the same setup section.
    ''' </summary>
    Friend Const REGVAL_STR_APPNAME As String = "AppName"
    Friend Const REGVAL_STR_VERSION As String = "Version"
    Friend Const REGVAL_STR_HELP As String = "Help"
    ''' <summary>
    ''' Help and HelpDesk are separate values. Registry value names match as whole strings, ignoring
    ''' case, so reading Help never returns HelpDesk data despite the shared start.
    ''' </summary>
    Friend Const REGVAL_STR_HELPDESK As String = "HelpDesk"
    Friend Const REGVAL_STR_LICENSEHELP As String = "LicenseHelp"
    Friend Const REGVAL_STR_ASSAYTEMPLATESROOT As String = "AssayTemplatesRoot"
    Friend Const REGVAL_STR_CELLASSAYTEMPLATES As String = "CellAssayTemplates"
    Friend Const REGVAL_STR_MOLECULARASSAYTEMPLATES As String = "MolecularAssayTemplates"
    Friend Const REGVAL_STR_DEMOASSAYTEMPLATES As String = "DemoAssayTemplates"
    ''' <summary>
    ''' AlternativeAssayToLoadOnStartup differs from AssayToLoadAtStartup further down in more than
    ''' case, so the two are stored as separate values.
    ''' </summary>
    Friend Const REGVAL_STR_ALTERNATIVEASSAYTOLOADONSTARTUP As String = "AlternativeAssayToLoadOnStartup"

    '                                 Values of type
    '        INSTRUMENTNAME                      - The name of the type of instrument -
    '        REQDFIRMWAREVERSION                 - The required firmware version is this is not the current firmware REG (empty if not installed by default)
    '        REQDFIRMWAREFILE                    - Path (including file name) of required firmware file if this is not preferred version
    Friend Const REGVAL_STR_INSTRUMENTNAME As String = "InstrumentName"
    ''' <summary>
    ''' The firmware version and firmware file are separate string names. The comment above ties
    ''' them to the case where the required firmware is not the preferred one, so both belong
    ''' together when either is read or written.
    ''' </summary>
    Friend Const REGVAL_STR_REQDFIRMWAREVERSION As String = "ReqdFirmwareVersion"
    Friend Const REGVAL_STR_REQDFIRMWAREFILE As String = "ReqdFirmwareFile"
    ''' <summary>
    ''' AutoRun is marked DW, a number, although it sits among string settings. The constant carries
    ''' only the name, so the stored type is set by whatever writes the value.
    ''' </summary>
    Friend Const REGVAL_DW_AUTORUN As String = "AutoRun"

    '        CELLULAR_CLAMSHELLS                - Holds the names of the cell type clamshell files to be used with this UI (bar separated)
    '        MOLECULAR_CLAMSHELLS               - Holds the names of the molecular type clamshell files to be used with this UI (bar separated)
    '        DEFAULT_MOLECULAR_ASSAY_TO_RUN     - The file name of the clamshell file holding the assays to run for molecular assay at launch of UI
    '        DEFAULT_CELLULAR_ASSAY_TO_RUN      - The file name of the clamshell file holding the assays to run for cell assay at launch of UI
    Friend Const REGVAL_STR_CELLULAR_CLAMSHELLS As String = "CellularClamShells"
    ''' <summary>
    ''' The stored string MolecluarClamShells is spelled differently from the constant's identifier.
    ''' Lookups match the string, so changing its letters would point to a different value and lose
    ''' any existing setting.
    ''' </summary>
    Friend Const REGVAL_STR_MOLECULAR_CLAMSHELLS As String = "MolecluarClamShells"
    Friend Const REGVAL_STR_DEFAULT_MOLECULAR_ASSAY_TO_RUN As String = "DefaultMolAssayToRun"
    Friend Const REGVAL_STR_DEFAULT_CELLULAR_ASSAY_TO_RUN As String = "DefaultCellAssayToRun"
    ''' <summary>
    ''' The three default-assay names share one form: Default, then Mol, Cell or Demo, then
    ''' AssayToRun. The comment block above covers only the molecular and cellular ones.
    ''' </summary>
    Friend Const REGVAL_STR_DEFAULT_DEMO_ASSAY_TO_RUN As String = "DefaultDemoAssayToRun"

    '        SupportedInstrumentTypes          - The UI displayed will be the superset of the instrument types mentioned here
    Friend Const REGVAL_STR_SUPPORTED_INSRTUMENT_TYPES As String = "SupportedInstrumentTypes"

    ' ********************************************************************************************************************************************************************
    '  These indicate the strings for User Preference REG values
    ' ************************************************************************************************************************************************************* *******
    '        ALERTWAV          - file path of the alertsound file (String Value)
    '        ALERTINTERVAL     - interval between alert sound repitition (DWORD Value)
    '        ALERTOFF          - alert sound ON/OFF (DWORD Value)
    '        AUTOLOCKINTERVAL  - autolock interval(DWORD Value)
    '        DATAFILEFORMAT    - the data file format(BIT Vector)
    '        DAILYDIRECTORY    - - should daily directory be made(DWORD Value)

    Friend Const REGVAL_STR_ALERTWAV As String = "AlertWav"
    ''' <summary>
    ''' From here the group mixes string and DWORD names. The STR or DW part of each identifier
    ''' matches the type given for it in the comment block above.
    ''' </summary>
    Friend Const REGVAL_DW_ALERTINTERVAL As String = "AlertInterval"
    Friend Const REGVAL_DW_ALERTOFF As String = "AlertOff"
    Friend Const REGVAL_DW_AUTOLOCKINTERVAL As String = "AutoLockInterval"
    ''' <summary>
    ''' The comment block gives DataFileFormat as a bit vector, so its data holds separate flags
    ''' rather than a single choice. The STR in the identifier is only a naming part; the constant
    ''' fixes the name, not the stored type.
    ''' </summary>
    Friend Const REGVAL_STR_DATAFILEFORMAT As String = "DataFileFormat"

    ''' <summary>
    ''' DefaultDir is a DW name standing on its own between the file-format and daily-directory
    ''' settings.
    ''' </summary>
    Friend Const REGVAL_DW_DEFAULTDIR As String = "DefaultDir"

    ''' <summary>
    ''' DailyDirectory is a yes-or-no number according to the comment block above. The names after
    ''' it that begin FileName differ only in the part after that word. Prefix is a separate string
    ''' name with no FileName start.
    ''' </summary>
    Friend Const REGVAL_DW_DAILYDIRECTORY As String = "DailyDirectory"
    Friend Const REGVAL_DW_FILENAMESERIALNO As String = "FileNameSerialNo"
    Friend Const REGVAL_DW_FILENAMEASSAYCLASSNAME As String = "FileNameAssayClassName"
    Friend Const REGVAL_DW_FILENAMEDATE As String = "FileNameDate"
    Friend Const REGVAL_DW_FILENAMETIME As String = "FileNameTime"
    Friend Const REGVAL_DW_FILENAMEPREFIX As String = "FileNamePrefix"
    Friend Const REGVAL_STR_PREFIX As String = "Prefix"

    ''' <summary>
    ''' There are twelve numbered colour names. OverlaidSignalColor &amp; i for i from 1 to 12 gives
    ''' exactly these strings, while 13 gives a name that has no constant here.
    ''' </summary>
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR1 As String = "OverlaidSignalColor1"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR2 As String = "OverlaidSignalColor2"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR3 As String = "OverlaidSignalColor3"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR4 As String = "OverlaidSignalColor4"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR5 As String = "OverlaidSignalColor5"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR6 As String = "OverlaidSignalColor6"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR7 As String = "OverlaidSignalColor7"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR8 As String = "OverlaidSignalColor8"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR9 As String = "OverlaidSignalColor9"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR10 As String = "OverlaidSignalColor10"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR11 As String = "OverlaidSignalColor11"
    Friend Const REGVAL_DW_OVERLAIDSIGNALCOLOR12 As String = "OverlaidSignalColor12"

    ' Addition to User Preferences relating to Log file management
    Friend Const REGVAL_DW_LIMITSYSTEMLOGFILESIZE As String = "LimitSystemLogFileSize"
    ''' <summary>
    ''' The log-size names pair by wording: LimitSystemLogFileSize with SystemLogFileSize, and
    ''' LimitPacketFilesSize with PacketFilesSize. All four are DW names.
    ''' </summary>
    Friend Const REGVAL_DW_SYSTEMLOGFILESIZE As String = "SystemLogFileSize"
    Friend Const REGVAL_DW_LIMITPACKETFILESSIZE As String = "LimitPacketFilesSize"
    Friend Const REGVAL_DW_PACKETFILESSIZE As String = "PacketFilesSize"

    ' Base Path for HTML and PDF files
    Friend Const REGVAL_STR_PDFFILES As String = "PDFDir"
    ''' <summary>
    ''' The stored names PDFDir and HTMLDir are separate values from the per-report folders further
    ''' down, such as PDF_Cellular_Dir, so changing one leaves the others unchanged.
    ''' </summary>
    Friend Const REGVAL_STR_HTMLFILES As String = "HTMLDir"

    ' Preference regarding Analysis pause for Assay settings and changes to regions and markers
    Friend Const REGVAL_DW_PAUSE_ANALYSIS_ON_CHANGE As String = "PauseAnalysisOnChange"

    ' AutoExport preference
    Friend Const REGVAL_DW_AUTOEXPORT As String = "AutoExport"

    ' Add System Log Preference
    Friend Const REGVAL_STR_SYSTEMLOGBOOK As String = "SystemLogBook"

    ' Autoprint Files Preference
    Friend Const REGVAL_DW_AUTOPRINT As String = "AutoPrint"

    '----------------------------------
    '   Reporting related strings
    '----------------------------------
    Friend Const REGVAL_SZ_TEMPLATEPATH As String = "ReportTemplatePath"
    ''' <summary>
    ''' Both SZ and STR mark string names in this module, as ReportTemplatePath just above and the
    ''' many STR names show. LogChipQuality is a DW switch.
    ''' </summary>
    Friend Const REGVAL_DW_LOGCHIPQUALITY As String = "LogChipQuality"

    ' User Preferences for Instrument Pane Customization
    Friend Const REGVAL_DW_USER_DEFINED_INSTRUMENT_PANES As String = "NoOfInstrumentPanes"
    ' Compression DW setting
    Friend Const REGVAL_DW_COMPRESSION_TECHNIQUE As String = "CompressionTechnique"

    ' Result Flagging Configuration
    Friend Const REGVAL_SZ_RESULTFLAGGINGCONFIGURATION As String = "ConfigurationXML"

    ' Auto Export Database
    Friend Const REGVAL_DW_AUTOEXPORTDB As String = "AutoExportDB"


    ' Cell library database path
    Friend Const REGVAL_SZ_CELLDBPATH As String = "CellDB"
    ''' <summary>
    ''' Three database paths are stored under one name each: CellDB, xNADB and ProteinDB. Registry
    ''' names ignore case, so xNADB and XNADB would be the same value.
    ''' </summary>
    Friend Const REGVAL_SZ_XNADBPATH As String = "xNADB"
    Friend Const REGVAL_SZ_PROTEINDBPATH As String = "ProteinDB"


    ' Style sheet path, xsd path path and test xml file paths 
    Friend Const REGVAL_SZ_APP_STYLE_SHEET As String = "AppStyleSheet"
    ''' <summary>
    ''' Each of these holds a path string. The diagnosis and validation test files share one schema
    ''' name, DiagnosisAndValidationXSD, while each test file has its own name.
    ''' </summary>
    Friend Const REGVAL_SZ_DIAGNOSISANDVALIDATION_XSD As String = "DiagnosisAndValidationXSD"
    Friend Const REGVAL_SZ_DIAGNOSIS_TEST_XML As String = "DiagnosisTestXML"
    Friend Const REGVAL_SZ_VALIDATION_TEST_XML As String = "ValidationTestXML"

    ' File Path for VespucciUIInfo.DC, UIInfoComputer Tool saves this file at the path specified by this key
    Friend Const REGVAL_SZ_VESPUCCI_UI_INFO_DC_FILE As String = "VespucciUIInfoDCFile"
    ''' <summary>
    ''' FolderName is a generic name. This module gives no key for it, so only the key chosen by
    ''' whoever reads or writes it separates it from other values of that name.
    ''' </summary>
    Friend Const REGVAL_SZ_FOLDER_NAME As String = "FolderName"

    '*******************************************************
    '****Vespucci Related Weblink URL Strings**************
    '*******************************************************
    Friend Const WEBLINK_URL_BIOANALYZERONLINE As String = "Weblink_url_bioanalyzeronline"
    ''' <summary>
    ''' These strings are value names, not the links themselves. The address for each link is
    ''' whatever data is stored under the name, so a link can change without rebuilding the program.
    ''' </summary>
    Friend Const WEBLINK_URL_ONLINESTORE As String = "Weblink_url_onlinestore"
    Friend Const WEBLINK_URL_BIOANALYZERUSERFORUM As String = "Weblink_url_bioanalyzeruserforum"
    Friend Const WEBLINK_URL_DIVERSILABONLINE As String = "Weblink_url_diversilabonline"
    Friend Const WEBLINK_URL_RINDB As String = "Weblink_url_RINdb"
    ' Adding Comparison Report Template Preferences
    ' Window Placement Preferences for Comparison Results Landing Page
    Friend Const REGVAL_DW_MAXIMIZED As String = "Maximized"
    ''' <summary>
    ''' Window placement uses separate numbers: Maximized as a switch, and Top, Left, Width and
    ''' Height for position and size. Names this short recur easily, so their meaning depends on the
    ''' key they are stored under.
    ''' </summary>
    Friend Const REGVAL_DW_TOP As String = "Top"
    Friend Const REGVAL_DW_LEFT As String = "Left"
    Friend Const REGVAL_DW_WIDTH As String = "Width"
    Friend Const REGVAL_DW_HEIGHT As String = "Height"
    Friend Const REGVAL_DW_SHOWTREEVIEW As String = "ShowTreeView"
    Friend Const REGVAL_DW_SHOWCHIPVIEW As String = "ShowChipView"
    Friend Const REGVAL_DW_SHOWCONTEXTBAR As String = "ShowContextBar"
    ''' <summary>
    ''' ContextBarWidth pairs with ShowContextBar as a show switch plus a width, the same shape as
    ''' ShowSetpoints and SetpointsWidth below.
    ''' </summary>
    Friend Const REGVAL_DW_CONTEXTBARWIDTH As String = "ContextBarWidth"

    ''' <summary>
    ''' This is the second show-plus-width pair. Each pair is two independent DW values, so a width
    ''' stays stored even while its pane is hidden.
    ''' </summary>
    Friend Const REGVAL_DW_SHOWSETPOINTS As String = "ShowSetpoints"
    Friend Const REGVAL_DW_SETPOINTSWIDTH As String = "SetpointsWidth"


    ' Assays that were recently accessed
    Friend Const REGVAL_STR_ASSAYTOLOADATSTARTUP As String = "AssayToLoadAtStartup"
    ''' <summary>
    ''' AssayFiles, DataFiles, ValidationFiles and DiagnosisFiles are plain nouns with no Recent or
    ''' Default part, which keeps them distinct from the numbered recent-file names below.
    ''' </summary>
    Friend Const REGVAL_STR_ASSAYFILES As String = "AssayFiles"


    ''' <summary>
    ''' These three names share the Files ending with AssayFiles above, one per kind of file.
    ''' </summary>
    Friend Const REGVAL_STR_DATAFILES As String = "DataFiles"
    Friend Const REGVAL_STR_VALIDATIONFILES As String = "ValidationFiles"
    Friend Const REGVAL_STR_DIAGNOSISFILES As String = "DiagnosisFiles"
    'User Management:Diagnosis Software:AutoLogin/Logout+LockAsk
    Friend Const REGVAL_STR_RECENTFILE As String = "RecentFile"
    ''' <summary>
    ''' The recent-file names run from the bare RecentFile through RecentFile10, eleven names in
    ''' all. RecentFile &amp; n for n from 1 to 10 reproduces the numbered ones, and the bare name
    ''' is its own value, not RecentFile0.
    ''' </summary>
    Friend Const REGVAL_STR_RECENTFILE1 As String = "RecentFile1"
    Friend Const REGVAL_STR_RECENTFILE2 As String = "RecentFile2"
    Friend Const REGVAL_STR_RECENTFILE3 As String = "RecentFile3"
    Friend Const REGVAL_STR_RECENTFILE4 As String = "RecentFile4"
    Friend Const REGVAL_STR_RECENTFILE5 As String = "RecentFile5"
    Friend Const REGVAL_STR_RECENTFILE6 As String = "RecentFile6"
    Friend Const REGVAL_STR_RECENTFILE7 As String = "RecentFile7"
    Friend Const REGVAL_STR_RECENTFILE8 As String = "RecentFile8"
    Friend Const REGVAL_STR_RECENTFILE9 As String = "RecentFile9"
    'added for precision Automation
    Friend Const REGVAL_STR_RECENTFILE10 As String = "RecentFile10"


    'Data Repository Information about default file paths/Macro/Template Directory
    ' Where to import
    Friend Const REGVAL_STR_IMPORTCHIPSUMMARYINFO As String = "ImportChipSummaryInfo"
    ' Recent Assays  : Immediately Below.
    Friend Const REGVAL_STR_RECENT_ASSAY As String = "RecentAssay"
    ''' <summary>
    ''' There are six recent-assay names: RecentAssay, then RecentAssay1 to RecentAssay5. They
    ''' follow the same pattern as the recent files with a shorter range, so RecentAssay &amp; 6
    ''' matches no constant here.
    ''' </summary>
    Friend Const REGVAL_STR_RECENT_ASSAY1 As String = "RecentAssay1"
    Friend Const REGVAL_STR_RECENT_ASSAY2 As String = "RecentAssay2"
    Friend Const REGVAL_STR_RECENT_ASSAY3 As String = "RecentAssay3"
    Friend Const REGVAL_STR_RECENT_ASSAY4 As String = "RecentAssay4"
    Friend Const REGVAL_STR_RECENT_ASSAY5 As String = "RecentAssay5"

    ' Set Page Information
    Friend Const REGVAL_SZ_LEFTMARGIN As String = "PageLeftMargin"
    ''' <summary>
    ''' The margins have SZ names and are kept as text, while orientation, paper size and bin below
    ''' have DW names. Comparing two margins as strings orders them by character, so "10" sorts
    ''' before "9".
    ''' </summary>
    Friend Const REGVAL_SZ_RIGHTMARGIN As String = "PageRightMargin"
    Friend Const REGVAL_SZ_TOPMARGIN As String = "PageTopMargin"
    Friend Const REGVAL_SZ_BOTTOMMARGIN As String = "PageBottomMargin"
    Friend Const REGVAL_DW_ORIENTATION As String = "PageOrientation" '3
    Friend Const REGVAL_DW_PAPERSIZE As String = "PaperSize" '15
    Friend Const REGVAL_DW_PAPERBIN As String = "PaperBin" '15
    ''' <summary>
    ''' Device_Name has STRING in its identifier, a third spelling of the string marker beside SZ
    ''' and STR.
    ''' </summary>
    Friend Const REGVAL_STRING_DEVICENAME As String = "Device_Name"

    ' New Format or Old Format
    Friend Const REGVAL_DW_FIXED_LAYOUT As String = "Fixed_Layout"

    ' Report Option  (Common)
    Friend Const REGVAL_DW_HISTSUMMARY As String = "Histogram_Summary"
    ''' <summary>
    ''' Report option names use underscores between words, unlike most names earlier in the module.
    ''' The exact characters matter: Dotplot_Summary and DotplotSummary would be different values.
    ''' </summary>
    Friend Const REGVAL_DW_DOTPLOTSUMMARY As String = "Dotplot_Summary"
    Friend Const REGVAL_DW_DOTPLOTSTATS As String = "Dotplot_Statistics"
    Friend Const REGVAL_DW_HISTOGRAMSTATS As String = "Histogram_Statistics"


    ' Report Option
    Friend Const REGVAL_DW_CELLRUNSUMMARY As String = "Run_Summary"
    ''' <summary>
    ''' The cellular report names carry no Cellular suffix except the generate switches. The
    ''' molecular group below adds _Molecular even to Run_Summary, so the two run summaries stay
    ''' separate values.
    ''' </summary>
    Friend Const REGVAL_DW_CELLASSAYDETAILS As String = "Cell_Assay_Details"
    Friend Const REGVAL_DW_ALLSAMPLES As String = "All_Samples"
    ''' <summary>
    ''' Samples_Selected is the only SZ name in this group, text beside the All_Samples switch and
    ''' the Samples_Per_Page count.
    ''' </summary>
    Friend Const REGVAL_SZ_SAMPLESTRING As String = "Samples_Selected"
    Friend Const REGVAL_DW_SAMPLESPERPAGE As String = "Samples_Per_Page"
    ''' <summary>
    ''' The generate switches follow Generate_, then HTML or PDF, then the report kind: Cellular
    ''' here, and Molecular, Validation, Diagnosis and Comparison further down.
    ''' </summary>
    Friend Const REGVAL_DW_CELLGENHTML As String = "Generate_HTML_Cellular"
    Friend Const REGVAL_DW_CELLGENPDF As String = "Generate_PDF_Cellular"

    ' Cellular HTML Directory
    Friend Const REGVAL_SZ_CELL_HTML_DIR As String = "HTML_Cellular_Dir"
    ''' <summary>
    ''' Each report kind has its own folder names: HTML_ or PDF_, then the kind, then _Dir. This
    ''' holds for Cellular, Molecular, Validation, Diagnosis and Comparison.
    ''' </summary>
    Friend Const REGVAL_SZ_CELL_PDF_DIR As String = "PDF_Cellular_Dir"

    ' Logbooks
    Friend Const REGVAL_DW_CELLRUNLOGBOOK As String = "RunLogbook_Cellular"
    ''' <summary>
    ''' Each logbook name, RunLogbook_, SignatureLogbook_ and AuditTrail_, appears once with
    ''' _Cellular and once with _Molecular, so the two assay kinds keep separate switches.
    ''' </summary>
    Friend Const REGVAL_DW_CELLSIGNATURELOGBOOK As String = "SignatureLogbook_Cellular"
    Friend Const REGVAL_DW_CELLAUDITTRAIL As String = "AuditTrail_Cellular"

    ' Molecular Report Options
    Friend Const REGVAL_DW_MOLRUNSUMMARY As String = "Run_Summary_Molecular"
    ''' <summary>
    ''' Apart from the two names ending in _Molecular, the molecular group uses bare names such as
    ''' Electropherogram and Gel. The comparison group repeats several of these with a _Comparison
    ''' suffix.
    ''' </summary>
    Friend Const REGVAL_DW_MOLASSAYDETAILS As String = "Assay_Details_Molecular"
    Friend Const REGVAL_DW_ELECTRO As String = "Electropherogram"
    Friend Const REGVAL_DW_GEL As String = "Gel"
    Friend Const REGVAL_DW_RESULTS As String = "Combined_Results"
    Friend Const REGVAL_DW_CALIBCURVE As String = "Calibration_Curve"

    ' Adding Standard Curve Report.
    Friend Const REGVAL_DW_STANDARDCURVE As String = "Standard_Curve"

    ''' <summary>
    ''' All_Wells, Wells_Selected and Wells_Per_Page mirror the cellular All_Samples,
    ''' Samples_Selected and Samples_Per_Page, with wells in place of samples.
    ''' </summary>
    Friend Const REGVAL_DW_ALLWELLS As String = "All_Wells"
    Friend Const REGVAL_SZ_WELLSTRING As String = "Wells_Selected"
    Friend Const REGVAL_DW_MOLGENHTML As String = "Generate_HTML_Molecular"
    Friend Const REGVAL_DW_MOLGENPDF As String = "Generate_PDF_Molecular"
    ' Molecular HTML Directory
    Friend Const REGVAL_SZ_MOL_HTML_DIR As String = "HTML_Molecular_Dir"
    Friend Const REGVAL_SZ_MOL_PDF_DIR As String = "PDF_Molecular_Dir"

    Friend Const REGVAL_DW_WELLSPERPAGE As String = "Wells_Per_Page"
    ''' <summary>
    ''' Exclude_Markers and Include_Ladder are DW switches. Their auto export counterparts further
    ''' down are separate names, Molecular_Autoexport_Exclude_Markers and
    ''' Molecular_Autoexport_Include_Ladder.
    ''' </summary>
    Friend Const REGVAL_DW_EXCMARKERS As String = "Exclude_Markers"
    Friend Const REGVAL_DW_INCLADDER As String = "Include_Ladder"
    Friend Const REGVAL_DW_MOLRUNLOGBOOK As String = "RunLogbook_Molecular"
    Friend Const REGVAL_DW_MOLSIGNATURELOGBOOK As String = "SignatureLogbook_Molecular"
    Friend Const REGVAL_DW_MOLAUDITTRAIL As String = "AuditTrail_Molecular"

    ' Validation Report Options
    Friend Const REGVAL_DW_VALIDIQSW As String = "IQ_SW"
    ''' <summary>
    ''' The validation report has four switches, IQ and OQ each split into SW and HW, joined by an
    ''' underscore.
    ''' </summary>
    Friend Const REGVAL_DW_VALIDIQHW As String = "IQ_HW"
    Friend Const REGVAL_DW_VALIDOQSW As String = "OQ_SW"
    Friend Const REGVAL_DW_VALIDOQHW As String = "OQ_HW"
    Friend Const REGVAL_DW_VALIDGENHTML As String = "Generate_HTML_Validation"
    Friend Const REGVAL_DW_VALIDGENPDF As String = "Generate_PDF_Validation"
    ' Validation HTML/PDF Directory
    Friend Const REGVAL_SZ_VALID_HTML_DIR As String = "HTML_Validation_Dir"
    Friend Const REGVAL_SZ_VALID_PDF_DIR As String = "PDF_Validation_Dir"


    ' Diagnosis Report Options
    Friend Const REGVAL_DW_DIAG_GENHTML As String = "Generate_HTML_Diagnosis"
    ''' <summary>
    ''' Diagnosis has only the generate switches and folder names. No per-section report options
    ''' appear for it here.
    ''' </summary>
    Friend Const REGVAL_DW_DIAG_GENPDF As String = "Generate_PDF_Diagnosis"
    ' Diagnosis HTML/PDF Directory
    Friend Const REGVAL_SZ_DIAG_HTML_DIR As String = "HTML_Diagnosis_Dir"
    Friend Const REGVAL_SZ_DIAG_PDF_DIR As String = "PDF_Diagnosis_Dir"

    ' Comparison Report Options
    Friend Const REGVAL_DW_COMPARISON_SUMMARY As String = "Comparison_Summary"
    ''' <summary>
    ''' Electropherogram_Comparison is the molecular Electropherogram name with _Comparison added.
    ''' Gel, Combined_Results and All_Wells follow the same rule in this group.
    ''' </summary>
    Friend Const REGVAL_DW_COMPARISON_ELECTRO As String = "Electropherogram_Comparison"
    ' Add toggle for image display
    Friend Const REGVAL_DW_COMPARISON_GEL As String = "Gel_Comparison"
    Friend Const REGVAL_DW_COMPARISON_RESULTS As String = "Combined_Results_Comparison"
    Friend Const REGVAL_DW_COMPARISON_ALLWELLS As String = "All_Wells_Comparison"
    ''' <summary>
    ''' Wells_SelectedComparison joins Comparison without the underscore its neighbours use.
    ''' Appending _Comparison to Wells_Selected therefore gives a different name from this one.
    ''' </summary>
    Friend Const REGVAL_SZ_COMPARISON_WELLSTRING As String = "Wells_SelectedComparison"
    Friend Const REGVAL_DW_COMPARISON_MOLGENHTML As String = "Generate_HTML_Comparison"
    Friend Const REGVAL_DW_COMPARISON_MOLGENPDF As String = "Generate_PDF_Comparison"
    ' Comparison HTML/PDF Directory
    Friend Const REGVAL_SZ_COMPARISON_HTML_DIR As String = "HTML_Comparison_Dir"
    Friend Const REGVAL_SZ_COMPARISON_PDF_DIR As String = "PDF_Comparison_Dir"


    ''' <summary>
    ''' Wells_Per_Page_Comparison and Exclude_Markers_Comparison are the molecular names with
    ''' _Comparison added.
    ''' </summary>
    Friend Const REGVAL_DW_COMPARISON_WELLSPERPAGE As String = "Wells_Per_Page_Comparison"
    Friend Const REGVAL_DW_COMPARISON_EXCMARKERS As String = "Exclude_Markers_Comparison"

    ' Below preferences are used by Auto Print Task
    ' Set Page Information
    Friend Const REGVAL_SZ_AUTOPRINT_LEFTMARGIN As String = "AP_PageLeftMargin"
    ''' <summary>
    ''' Each auto print page-setup name is the manual page-setup name with AP_ in front, for example
    ''' PageLeftMargin becoming AP_PageLeftMargin. All eight page-setup names follow this, so the
    ''' two print paths keep independent settings.
    ''' </summary>
    Friend Const REGVAL_SZ_AUTOPRINT_RIGHTMARGIN As String = "AP_PageRightMargin"
    Friend Const REGVAL_SZ_AUTOPRINT_TOPMARGIN As String = "AP_PageTopMargin"
    Friend Const REGVAL_SZ_AUTOPRINT_BOTTOMMARGIN As String = "AP_PageBottomMargin"
    Friend Const REGVAL_DW_AUTOPRINT_ORIENTATION As String = "AP_PageOrientation" '3
    Friend Const REGVAL_DW_AUTOPRINT_PAPERSIZE As String = "AP_PaperSize" '15
    Friend Const REGVAL_DW_AUTOPRINT_PAPERBIN As String = "AP_PaperBin" '15
    Friend Const REGVAL_SZ_AUTOPRINT_DEVICENAME As String = "AP_Device_Name"

    ' Report Option  (Common) for Auto Print
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_RUNSUMMARY As String = "AP_Common_Run_Summary"
    ''' <summary>
    ''' The auto print report names put AP_Common_ in front, except AP_Samples_Per_Page, which
    ''' leaves out Common. Its manual counterpart Samples_Per_Page differs only by the AP_ prefix.
    ''' </summary>
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_ASSAYDETAILS As String = "AP_Common_Assay_Details"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_SAMPLEDATA As String = "AP_Common_Sample_Data"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_GELLIKE As String = "AP_Common_Gel"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_CALIBRATIONCURVE As String = "AP_Common_Calibration_Curve"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_STANDARDCURVE As String = "AP_Common_Standard_Curve"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_SAMPLESPERPAGE As String = "AP_Samples_Per_Page"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_PRINTHTML As String = "AP_Common_Print_HTML"
    Friend Const REGVAL_DW_AUTOPRINT_COMMON_PRINTPDF As String = "AP_Common_Print_PDF"

    ''' <summary>
    ''' CustomAlertWav and CustomDir are their own names, separate from AlertWav and DefaultDir
    ''' earlier in the module.
    ''' </summary>
    Friend Const REGVAL_STR_CUSTOMALERTWAV As String = "CustomAlertWav"
    Friend Const REGVAL_STR_CUSTOMDIR As String = "CustomDir"

    'Instrument Pane Default Settings
    Friend Const REGVAL_STR_INSTRUMENT_PANE_DEFAULT_SETTINGS As String = "DefaultInstrumentPaneSettings"

    ' Crash Recovery Settings
    Friend Const REGVAL_STR_INSTRUMENT_CRASH_RECOVERY_SETTINGS As String = "DefaultCrashRecoverySettings"


    ' DATA EXPORT REGISTRY KEYS
    Friend Const REGVAL_SZ_ARCHIVE_EXPORT_PATH As String = "ArchiveExportPath"

    ' Common export
    Friend Const REGVAL_DW_CELL_EXPORT_RESULTTABLE As String = "Cell_Result_Table"
    ''' <summary>
    ''' Manual export names start with Cell_. The auto export names below insert Autoexport_ after
    ''' Cell_, as in Cell_Result_Table and Cell_Autoexport_Result_Table. There are twelve such
    ''' pairs, so the two export paths keep their choices separately.
    ''' </summary>
    Friend Const REGVAL_DW_CELL_EXPORT_FCSDATA As String = "Cell_FCS_Data"
    Friend Const REGVAL_DW_CELL_EXPORT_EVENTDATA As String = "Cell_Event_Data"
    Friend Const REGVAL_DW_CELL_EXPORT_DOTPLOTIMAGES As String = "Cell_DotPlot_Images"
    Friend Const REGVAL_DW_CELL_EXPORT_HISTOGRAMIMAGES As String = "Cell_Histogram_Images"
    Friend Const REGVAL_DW_CELL_EXPORT_XML As String = "Cell_XML"
    ''' <summary>
    ''' Image formats have one switch per image kind and format: BMP, JPEG and WMF for dot plots and
    ''' again for histograms. They are separate values, so more than one can be stored as on at
    ''' once.
    ''' </summary>
    Friend Const REGVAL_DW_CELL_EXPORT_DOTPLOT_BMP As String = "Cell_DotPlot_BMP"
    Friend Const REGVAL_DW_CELL_EXPORT_DOTPLOT_JPEG As String = "Cell_DotPlot_JPEG"
    Friend Const REGVAL_DW_CELL_EXPORT_DOTPLOT_WMF As String = "Cell_DotPlot_WMF"
    Friend Const REGVAL_DW_CELL_EXPORT_HISTOGRAM_BMP As String = "Cell_Histogram_BMP"
    Friend Const REGVAL_DW_CELL_EXPORT_HISTOGRAM_JPEG As String = "Cell_Histogram_JPEG"
    Friend Const REGVAL_DW_CELL_EXPORT_HISTOGRAM_WMF As String = "Cell_Histogram_WMF"


    ''' <summary>
    ''' Cell_Custom_Directory_Selected is a DW switch and Cell_Custom_Directory the folder string;
    ''' they pair by name. Cell_Daily_Sub_Directory is a third, separate switch.
    ''' </summary>
    Friend Const REGVAL_DW_CELL_EXPORT_CUSTOMDIRECTORY_SELECTED As String = "Cell_Custom_Directory_Selected"
    Friend Const REGVAL_STR_CELL_EXPORT_CUSTOMDIRECTORY As String = "Cell_Custom_Directory"
    Friend Const REGVAL_DW_CELL_EXPORT_DAILYSUBDIRECTORY As String = "Cell_Daily_Sub_Directory"

    ' Common Autoexport
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_RESULTTABLE As String = "Cell_Autoexport_Result_Table"
    ''' <summary>
    ''' The cellular auto export names mirror the manual export list above one for one, twelve names
    ''' in the same order.
    ''' </summary>
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_FCSDATA As String = "Cell_Autoexport_FCS_Data"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_EVENTDATA As String = "Cell_Autoexport_Event_Data"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_DOTPLOTIMAGES As String = "Cell_Autoexport_DotPlot_Images"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_HISTOGRAMIMAGES As String = "Cell_Autoexport_Histogram_Images"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_XML As String = "Cell_Autoexport_XML"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_DOTPLOT_BMP As String = "Cell_Autoexport_DotPlot_BMP"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_DOTPLOT_JPEG As String = "Cell_Autoexport_DotPlot_JPEG"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_DOTPLOT_WMF As String = "Cell_Autoexport_DotPlot_WMF"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_HISTOGRAM_BMP As String = "Cell_Autoexport_Histogram_BMP"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_HISTOGRAM_JPEG As String = "Cell_Autoexport_Histogram_JPEG"
    Friend Const REGVAL_DW_CELL_AUTOEXPORT_HISTOGRAM_WMF As String = "Cell_Autoexport_Histogram_WMF"

    'Molecular Autoexport
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_RESULTTABLE As String = "Molecular_Autoexport_Result_Table"
    ''' <summary>
    ''' There are twenty-four molecular auto export names. Each matches a manual export name below
    ''' with Autoexport_ inserted after Molecular_, as with Molecular_Gel_Single_TIFF and
    ''' Molecular_Autoexport_Gel_Single_TIFF.
    ''' </summary>
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_RESULTTABLE_EXCLMARKERS As String = "Molecular_Autoexport_Exclude_Markers"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_RESULTTABLE_INCLLADDER As String = "Molecular_Autoexport_Include_Ladder"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_RESULTTABLE_EXCLPEAKS As String = "Molecular_Autoexport_Strip_Excluded_Peaks"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_ANDIDATA As String = "Molecular_Autoexport_Andi_Data"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EVENTDATA As String = "Molecular_Autoexport_Event_Data"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EVENTDATA_ALIGNMENT As String = "Molecular_Autoexport_Event_Data_Alignment"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GELIMAGES As String = "Molecular_Autoexport_Gel_Images"
    ''' <summary>
    ''' Single and separate gel images each have their own four formats, BMP, JPEG, TIFF and WMF, so
    ''' eight gel format switches sit under the two gel image choices.
    ''' </summary>
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SINGLE_IMAGE As String = "Molecular_Autoexport_Gel_Single_Image"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SEPARATE_IMAGES As String = "Molecular_Autoexport_Gel_Separate_Images"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SINGLE_BMP As String = "Molecular_Autoexport_Gel_Single_BMP"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SINGLE_JPEG As String = "Molecular_Autoexport_Gel_Single_JPEG"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SINGLE_TIFF As String = "Molecular_Autoexport_Gel_Single_TIFF"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SINGLE_WMF As String = "Molecular_Autoexport_Gel_Single_WMF"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SEPARATE_BMP As String = "Molecular_Autoexport_Gel_Separate_BMP"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SEPARATE_JPEG As String = "Molecular_Autoexport_Gel_Separate_JPEG"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SEPARATE_TIFF As String = "Molecular_Autoexport_Gel_Separate_TIFF"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_GEL_SEPARATE_WMF As String = "Molecular_Autoexport_Gel_Separate_WMF"
    ''' <summary>
    ''' The electropherogram images repeat the gel scheme with one image choice and the same four
    ''' formats, BMP, JPEG, TIFF and WMF.
    ''' </summary>
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EGRAMIMAGES As String = "Molecular_Autoexport_EGram_Images"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EGRAM_BMP As String = "Molecular_Autoexport_EGram_BMP"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EGRAM_JPEG As String = "Molecular_Autoexport_EGram_JPEG"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EGRAM_TIFF As String = "Molecular_Autoexport_EGram_TIFF"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_EGRAM_WMF As String = "Molecular_Autoexport_EGram_WMF"
    Friend Const REGVAL_DW_MOL_AUTOEXPORT_XML As String = "Molecular_Autoexport_XML"


    ''' <summary>
    ''' Auto export keeps one folder name per kind of output: Result_Table, Andi, Event, FCS, Image
    ''' and XML, each followed by _Autoexport_Directory. None carries a Cell or Molecular part.
    ''' </summary>
    Friend Const REGVAL_STR_AUTOEXPORT_RESULTDIRECTORY As String = "Result_Table_Autoexport_Directory"
    Friend Const REGVAL_STR_AUTOEXPORT_ANDIDIRECTORY As String = "Andi_Autoexport_Directory"
    Friend Const REGVAL_STR_AUTOEXPORT_EVENTDIRECTORY As String = "Event_Autoexport_Directory"
    Friend Const REGVAL_STR_AUTOEXPORT_FCSDIRECTORY As String = "FCS_Autoexport_Directory"
    Friend Const REGVAL_STR_AUTOEXPORT_IMAGEDIRECTORY As String = "Image_Autoexport_Directory"
    Friend Const REGVAL_STR_AUTOEXPORT_XMLDIRECTORY As String = "XML_Autoexport_Directory"
    ' Molecular export
    Friend Const REGVAL_DW_AUTOEXPORT_DAILYSUBDIRECTORY As String = "Autoexport_Daily_Sub_Directory"

    ''' <summary>
    ''' These are the manual molecular export names, twenty-four of them in the same order as the
    ''' auto export list above, each without the Autoexport_ part.
    ''' </summary>
    Friend Const REGVAL_DW_MOL_EXPORT_RESULTTABLE As String = "Molecular_Result_Table"
    Friend Const REGVAL_DW_MOL_EXPORT_RESULTTABLE_EXCLMARKERS As String = "Molecular_Exclude_Markers"
    Friend Const REGVAL_DW_MOL_EXPORT_RESULTTABLE_INCLLADDER As String = "Molecular_Include_Ladder"
    Friend Const REGVAL_DW_MOL_EXPORT_RESULTTABLE_EXCLPEAKS As String = "Molecular_Strip_Excluded_Peaks"
    Friend Const REGVAL_DW_MOL_EXPORT_ANDIDATA As String = "Molecular_Andi_Data"
    Friend Const REGVAL_DW_MOL_EXPORT_EVENTDATA As String = "Molecular_Event_Data"
    Friend Const REGVAL_DW_MOL_EXPORT_EVENTDATA_ALIGNMENT As String = "Molecular_Event_Data_Alignment"
    Friend Const REGVAL_DW_MOL_EXPORT_GELIMAGES As String = "Molecular_Gel_Images"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SINGLE_IMAGE As String = "Molecular_Gel_Single_Image"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SEPARATE_IMAGES As String = "Molecular_Gel_Separate_Images"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SINGLE_BMP As String = "Molecular_Gel_Single_BMP"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SINGLE_JPEG As String = "Molecular_Gel_Single_JPEG"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SINGLE_TIFF As String = "Molecular_Gel_Single_TIFF"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SINGLE_WMF As String = "Molecular_Gel_Single_WMF"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SEPARATE_BMP As String = "Molecular_Gel_Separate_BMP"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SEPARATE_JPEG As String = "Molecular_Gel_Separate_JPEG"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SEPARATE_TIFF As String = "Molecular_Gel_Separate_TIFF"
    Friend Const REGVAL_DW_MOL_EXPORT_GEL_SEPARATE_WMF As String = "Molecular_Gel_Separate_WMF"
    Friend Const REGVAL_DW_MOL_EXPORT_EGRAMIMAGES As String = "Molecular_EGram_Images"
    Friend Const REGVAL_DW_MOL_EXPORT_EGRAM_BMP As String = "Molecular_EGram_BMP"
    Friend Const REGVAL_DW_MOL_EXPORT_EGRAM_JPEG As String = "Molecular_EGram_JPEG"
    Friend Const REGVAL_DW_MOL_EXPORT_EGRAM_TIFF As String = "Molecular_EGram_TIFF"
    Friend Const REGVAL_DW_MOL_EXPORT_EGRAM_WMF As String = "Molecular_EGram_WMF"
    Friend Const REGVAL_DW_MOL_EXPORT_XML As String = "Molecular_XML"


    ''' <summary>
    ''' The molecular custom-directory trio mirrors the cellular one, with Molecular_ in place of
    ''' Cell_.
    ''' </summary>
    Friend Const REGVAL_DW_MOL_EXPORT_CUSTOMDIRECTORY_SELECTED As String = "Molecular_Custom_Directory_Selected"
    Friend Const REGVAL_STR_MOL_EXPORT_CUSTOMDIRECTORY As String = "Molecular_Custom_Directory"
    Friend Const REGVAL_DW_MOL_EXPORT_DAILYSUBDIRECTORY As String = "Molecular_Daily_Sub_Directory"

    'comp file rec10
    Friend Const REGVAL_STR_RECENTCOMPFILE As String = "RecentCompFile"
    ''' <summary>
    ''' There are eleven recent comparison file names: RecentCompFile, then RecentCompFile1 to
    ''' RecentCompFile10. RecentCompFile &amp; n for n from 1 to 10 reproduces the numbered ones.
    ''' </summary>
    Friend Const REGVAL_STR_RECENTCOMPFILE1 As String = "RecentCompFile1"
    Friend Const REGVAL_STR_RECENTCOMPFILE2 As String = "RecentCompFile2"
    Friend Const REGVAL_STR_RECENTCOMPFILE3 As String = "RecentCompFile3"
    Friend Const REGVAL_STR_RECENTCOMPFILE4 As String = "RecentCompFile4"
    Friend Const REGVAL_STR_RECENTCOMPFILE5 As String = "RecentCompFile5"
    Friend Const REGVAL_STR_RECENTCOMPFILE6 As String = "RecentCompFile6"
    Friend Const REGVAL_STR_RECENTCOMPFILE7 As String = "RecentCompFile7"
    Friend Const REGVAL_STR_RECENTCOMPFILE8 As String = "RecentCompFile8"
    Friend Const REGVAL_STR_RECENTCOMPFILE9 As String = "RecentCompFile9"
    'added for precision Automation
    Friend Const REGVAL_STR_RECENTCOMPFILE10 As String = "RecentCompFile10"

    ''' <summary>
    ''' The recent validation files follow the same eleven-name scheme: RecentVldFile, then
    ''' RecentVldFile1 to RecentVldFile10.
    ''' </summary>
    Friend Const REGVAL_STR_RECENTVLDFILE As String = "RecentVldFile"
    Friend Const REGVAL_STR_RECENTVLDFILE1 As String = "RecentVldFile1"
    Friend Const REGVAL_STR_RECENTVLDFILE2 As String = "RecentVldFile2"
    Friend Const REGVAL_STR_RECENTVLDFILE3 As String = "RecentVldFile3"
    Friend Const REGVAL_STR_RECENTVLDFILE4 As String = "RecentVldFile4"
    Friend Const REGVAL_STR_RECENTVLDFILE5 As String = "RecentVldFile5"
    Friend Const REGVAL_STR_RECENTVLDFILE6 As String = "RecentVldFile6"
    Friend Const REGVAL_STR_RECENTVLDFILE7 As String = "RecentVldFile7"
    Friend Const REGVAL_STR_RECENTVLDFILE8 As String = "RecentVldFile8"
    Friend Const REGVAL_STR_RECENTVLDFILE9 As String = "RecentVldFile9"
    'added for precision Automation
    Friend Const REGVAL_STR_RECENTVLDFILE10 As String = "RecentVldFile10"
    ''' <summary>
    ''' CompContextOpenFilePath is the comparison member of the open-file-path family below. Each
    ''' such name holds one path string.
    ''' </summary>
    Friend Const REGVAL_SZ_COMP_CONTEXT_OPEN_FILE_PATH As String = "CompContextOpenFilePath"


    'CCS 15144 20-April-2015 CAF DC Seperation
    Friend Const REGVAL_SZ_OPEN_FILE_PATH As String = "OpenFilePath"
    ''' <summary>
    ''' Each of these names one path string, one per kind of file or context. All end in FilePath,
    ''' so they read as one family while staying separate values.
    ''' </summary>
    Friend Const REGVAL_SZ_INST_CONTEXT_OPEN_FILE_PATH As String = "InstContextOpenFilePath"
    Friend Const REGVAL_SZ_IMPORT_FILE_PATH As String = "ImportFilePath"
    Friend Const REGVAL_SZ_IMPORTSETPOINTS_FILE_PATH As String = "ImportSetPointsFilePath"
    Friend Const REGVAL_SZ_IMPORTMARKERSANDREGIONS_FILE_PATH As String = "ImportMarkersAndRegionsFilePath"
    Friend Const REGVAL_SZ_IMPORTEXPORTCHIPINFO_FILE_PATH As String = "ImportExportChipInfoFilePath"
    Friend Const REGVAL_SZ_RFUIRULES_FILE_PATH As String = "ResultFlaggingRulesFilePath"
    Friend Const REGVAL_SZ_VALIDATION_OPEN_FILE_PATH As String = "ValidationOpenFilePath"
    Friend Const REGVAL_SZ_DIAGNOSIS_OPEN_FILE_PATH As String = "DiagnosisOpenFilePath"

    ' New preferences for review options in the molecular results workspace
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ENHANCE_RNA_VIEW As String = "EnhanceRNAView"
    ''' <summary>
    ''' Short stored names such as OperationMode, ShowGrid and PeakDescription have no molecular or
    ''' review prefix. Only the key they are stored under separates them from other settings.
    ''' </summary>
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_OPERATION_MODE As String = "OperationMode"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_GLOBAL_VIEWPORT_LINKING As String = "GlobalViewportLinking"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_SHOW_DATA_POINTS As String = "ShowDataPoints"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_SWOW_GRADIENT As String = "ShowGradient"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_SHOW_GRID As String = "ShowGrid"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_PEAK_DESCRIPTION As String = "PeakDescription"
    ''' <summary>
    ''' EPGScaleMode and GelScaleMode below are separate DW values, one per kind of view.
    ''' </summary>
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_SCALE_MODE As String = "EPGScaleMode"

    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_ELECTROPHEROGRAM_SHOW_MANUAL_INTEGRATION_TIP As String = "ShowManualIntegrationTip"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_GELLIKEIMAGE_SCALE_MODE As String = "GelScaleMode"
    ''' <summary>
    ''' Class-level show-sizes names take the form class, then _ShowSizes: DNA, RNA, Protein, Other,
    ''' MDx, and SmallRNA further down.
    ''' </summary>
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_CLASS_SPECIFIC_DNA_SHOW_SIZES As String = "DNA_ShowSizes"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_CLASS_SPECIFIC_RNA_SHOW_SIZES As String = "RNA_ShowSizes"
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_CLASS_SPECIFIC_PROTEIN_SHOW_SIZES As String = "Protein_ShowSizes"

    'REV 442 Added code/key for Other Reagent Kit
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_CLASS_SPECIFIC_Other_SHOW_SIZES As String = "Other_ShowSizes"

    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_CLASS_SPECIFIC_MDx_SHOW_SIZES As String = "MDx_ShowSizes"

    'DNA LAbs Chip					
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_500_PEAK_TABLE_COLUMNS As String = "DNA_500_PeakTableColumns"
    ''' <summary>
    ''' Column layouts are stored per subclass as &lt;kind&gt;_PeakTableColumns and
    ''' &lt;kind&gt;_RegionTableColumns. For the 500 kind that gives DNA_500_PeakTableColumns and
    ''' DNA_500_RegionTableColumns, so a new kind needs both names.
    ''' </summary>
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_500_REGION_TABLE_COLUMNS As String = "DNA_500_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_1000_PEAK_TABLE_COLUMNS As String = "DNA_1000_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_1000_REGION_TABLE_COLUMNS As String = "DNA_1000_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_7500_PEAK_TABLE_COLUMNS As String = "DNA_7500_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_7500_REGION_TABLE_COLUMNS As String = "DNA_7500_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_12000_PEAK_TABLE_COLUMNS As String = "DNA_12000_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_12000_REGION_TABLE_COLUMNS As String = "DNA_12000_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plasmid_PEAK_TABLE_COLUMNS As String = "Plasmid_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plasmid_REGION_TABLE_COLUMNS As String = "Plasmid_RegionTableColumns"

    'RNA
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Total_RNA_PEAK_TABLE_COLUMNS As String = "Total_RNA_PeakTableColumns"
    ''' <summary>
    ''' Some groups add a third name, &lt;kind&gt;_FragmentTableColumns. In this module it appears
    ''' only with the RNA kinds and the labeled nucleic acid kinds. The DNA, plasmid and protein
    ''' kinds and SmallRNA have only peak and region names.
    ''' </summary>
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Total_RNA_FRAGMENT_TABLE_COLUMNS As String = "Total_RNA_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Total_RNA_REGION_TABLE_COLUMNS As String = "Total_RNA_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_PEAK_TABLE_COLUMNS As String = "mRNA_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_FRAGMENT_TABLE_COLUMNS As String = "mRNA_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_REGION_TABLE_COLUMNS As String = "mRNA_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_PEAK_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_FRAGMENT_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_REGION_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_RegionTableColumns"

    'Nano
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Nano_PEAK_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Nano_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Nano_FRAGMENT_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Nano_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Nano_REGION_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Nano_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Nano_PEAK_TABLE_COLUMNS As String = "mRNA_Nano_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Nano_FRAGMENT_TABLE_COLUMNS As String = "mRNA_Nano_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Nano_REGION_TABLE_COLUMNS As String = "mRNA_Nano_RegionTableColumns"

    'PICO
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Pico_PEAK_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Pico_FRAGMENT_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Pico_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_EukaryoteTotal_RNA_Pico_REGION_TABLE_COLUMNS As String = "EukaryoteTotal_RNA_Pico_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Pico_PEAK_TABLE_COLUMNS As String = "mRNA_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Pico_FRAGMENT_TABLE_COLUMNS As String = "mRNA_Pico_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_mRNA_Pico_REGION_TABLE_COLUMNS As String = "mRNA_Pico_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_Nano_PEAK_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_Nano_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_Nano_FRAGMENT_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_Nano_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Cy5_labeled_Nucleic_Acids_Nano_REGION_TABLE_COLUMNS As String = "Cy5_labeled_Nucleic_Acids_Nano_RegionTableColumns"

    'NEW RNA DNA MATRIX
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Pico_PEAK_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Pico_FRAGMENT_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Pico_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Pico_REGION_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Pico_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Nano_PEAK_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Nano_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Nano_FRAGMENT_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Nano_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_ProkaryoteTotal_RNA_Nano_REGION_TABLE_COLUMNS As String = "ProkaryoteTotal_RNA_Nano_RegionTableColumns"

    'PROTEIN
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_200_PEAK_TABLE_COLUMNS As String = "Protein_200_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_200_REGION_TABLE_COLUMNS As String = "Protein_200_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_50_PEAK_TABLE_COLUMNS As String = "Protein_50_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_50_REGION_TABLE_COLUMNS As String = "Protein_50_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_230_PEAK_TABLE_COLUMNS As String = "Protein_230_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_230_REGION_TABLE_COLUMNS As String = "Protein_230_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_80_PEAK_TABLE_COLUMNS As String = "Protein_80_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Protein_80_REGION_TABLE_COLUMNS As String = "Protein_80_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HiSensProtein_250_PEAK_TABLE_COLUMNS As String = "HiSensProtein_250_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HiSensProtein_250_REGION_TABLE_COLUMNS As String = "HiSensProtein_250_RegionTableColumns"

    'DIVERSILAB
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DiversiLab_PEAK_TABLE_COLUMNS As String = "DiversiLab_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DiversiLab_REGION_TABLE_COLUMNS As String = "DiversiLab_RegionTableColumns"

    'CRCT
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_LDL_PEAK_TABLE_COLUMNS As String = "LDL_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_LDL_REGION_TABLE_COLUMNS As String = "LDL_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HDL_PEAK_TABLE_COLUMNS As String = "HDL_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HDL_REGION_TABLE_COLUMNS As String = "HDL_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Screening_PEAK_TABLE_COLUMNS As String = "Screening_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Screening_REGION_TABLE_COLUMNS As String = "Screening_RegionTableColumns"

    '' SMALL RNA
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_SmallRNA_PEAK_TABLE_COLUMNS As String = "SmallRNA_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_SmallRNA_REGION_TABLE_COLUMNS As String = "SmallRNA_RegionTableColumns"

    ''' <summary>
    ''' The identifier contains SUBCLASS, but the stored string has the same &lt;kind&gt;_ShowSizes
    ''' form as the class-level names above.
    ''' </summary>
    Friend Const REGVAL_DW_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_SmallRNA_SHOW_SIZES As String = "SmallRNA_ShowSizes"


    'New Chips
    ' LargeProtein		
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_LargeProtein_PEAK_TABLE_COLUMNS As String = "LargeProtein_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_LargeProtein_REGION_TABLE_COLUMNS As String = "LargeProtein_RegionTableColumns"

    '' Hi Res DNA. 
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HiResDNA_PEAK_TABLE_COLUMNS As String = "HiResDNA_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_HiResDNA_REGION_TABLE_COLUMNS As String = "HiResDNA_RegionTableColumns"


    ' Plant RNA Nano/ Pico
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Nano_PEAK_TABLE_COLUMNS As String = "Plant_RNA_Nano_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Nano_FRAGMENT_TABLE_COLUMNS As String = "Plant_RNA_Nano_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Nano_REGION_TABLE_COLUMNS As String = "Plant_RNA_Nano_RegionTableColumns"

    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Pico_PEAK_TABLE_COLUMNS As String = "Plant_RNA_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Pico_FRAGMENT_TABLE_COLUMNS As String = "Plant_RNA_Pico_FragmentTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plant_RNA_Pico_REGION_TABLE_COLUMNS As String = "Plant_RNA_Pico_RegionTableColumns"

    'Dna Pico
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_1000_Pico_PEAK_TABLE_COLUMNS As String = "DNA_1000_Pico_PeakTableColumns"
    ''' <summary>
    ''' The Pico DNA names add _Pico after the size, so DNA_1000_Pico_PeakTableColumns and
    ''' DNA_1000_PeakTableColumns are separate values.
    ''' </summary>
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_1000_Pico_REGION_TABLE_COLUMNS As String = "DNA_1000_Pico_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_7500_Pico_PEAK_TABLE_COLUMNS As String = "DNA_7500_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_7500_Pico_REGION_TABLE_COLUMNS As String = "DNA_7500_Pico_RegionTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_12000_Pico_PEAK_TABLE_COLUMNS As String = "DNA_12000_Pico_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_DNA_12000_Pico_REGION_TABLE_COLUMNS As String = "DNA_12000_Pico_RegionTableColumns"
    ''' <summary>
    ''' Plasmid_15000 adds a size to the plain Plasmid kind above, giving two separate pairs of
    ''' column names.
    ''' </summary>
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plasmid_15000_PEAK_TABLE_COLUMNS As String = "Plasmid_15000_PeakTableColumns"
    Friend Const REGVAL_STR_MOLECULAR_RESULT_REVIEW_SUBCLASS_SPECIFIC_Plasmid_15000_REGION_TABLE_COLUMNS As String = "Plasmid_15000_RegionTableColumns"

    ''' <summary>
    ''' The cellular result tables keep one column name each, Blue_Histogram, Red_Histogram and
    ''' DotPlot, each followed by _ResultTableColumns, with no region or peak split.
    ''' </summary>
    Friend Const REGVAL_STR_CELLULAR_RESULT_REVIEW_BLUE_HISTOGRAM_RESULT_TABLE_COLUMNS As String = "Blue_Histogram_ResultTableColumns"
    Friend Const REGVAL_STR_CELLULAR_RESULT_REVIEW_RED_HISTOGRAM_RESULT_TABLE_COLUMNS As String = "Red_Histogram_ResultTableColumns"
    Friend Const REGVAL_STR_CELLULAR_RESULT_REVIEW_DOTPLOT_RESULT_TABLE_COLUMNS As String = "DotPlot_ResultTableColumns"

    ' Log Book Configuration Columns 
    Friend Const REGVAL_STR_LOGBOOK_CONFIGURATION_SYSTEMLOG_COLUMNS As String = "SystemLogColumns"
    ''' <summary>
    ''' Each logbook column list pairs with a count whose name is the list name plus _VisibleCount:
    ''' SystemLogColumns with SystemLogColumns_VisibleCount, and RunLogColumns with
    ''' RunLogColumns_VisibleCount.
    ''' </summary>
    Friend Const REGVAL_DW_LOGBOOK_CONFIGURATION_SYSTEMLOG_VISIBLE_COLUMNS_COUNT As String = "SystemLogColumns_VisibleCount"
    Friend Const REGVAL_STR_LOGBOOK_CONFIGURATION_RUNLOG_COLUMNS As String = "RunLogColumns"
    Friend Const REGVAL_DW_LOGBOOK_CONFIGURATION_RUNLOG_VISIBLE_COLUMNS_COUNT As String = "RunLogColumns_VisibleCount"

    ' Crash Recovery test assay settings
    Friend Const REGVAL_STR_AUTOFOCUS_TEST_CHIP_SETTINGS As String = "AutoFocusTestChipSettings"
    ''' <summary>
    ''' All lot and QC limit names here are STR, so minimums and maximums are kept as text. Compared
    ''' as strings, "10" sorts before "9", so a numeric check needs a conversion first.
    ''' </summary>
    Friend Const REGVAL_STR_CHIPLOT As String = "ChipLot"
    Friend Const REGVAL_STR_REAGENTKITLOT1 As String = "ReagentKitLot1"
    Friend Const REGVAL_STR_REAGENTKITLOT2 As String = "ReagentKitLot2"


    Friend Const REGVAL_STR_DYELOT As String = "DyeLot"
    Friend Const REGVAL_STR_QC1MINIMUM As String = "QC1Minimum"
    Friend Const REGVAL_STR_QC1MAXIMUM As String = "QC1Maximum"
    Friend Const REGVAL_STR_QC2MINIMUM As String = "QC2Minimum"
    Friend Const REGVAL_STR_QC2MAXIMUM As String = "QC2Maximum"

    ' Autofocus Test Chip - Allowing a set of instruments not 
    ' to supply a validation run, but to use the required diagnosis files. 
    Friend Const REGVAL_STR_INSTRUMENT_NO_VALIDATION_RUN As String = "InstrumentWithNoComplianceSupport"


    '---------------------
    ' License server keys
    '---------------------
    Friend Const REGPATH_LICENSESERVER_BASE As String = "SOFTWARE\Agilent\common\LicenseServer"
    ''' <summary>
    ''' The base path above is the only key path in the module and has no hive or leading backslash,
    ''' so the caller picks the root key. Under HKEY_LOCAL_MACHINE, Windows redirects a 32-bit
    ''' process on 64-bit Windows to the 32-bit view of SOFTWARE.
    ''' </summary>
    Friend Const REGVAL_SZ_LICENSESERVER_HELP As String = "HelpLocation" ' path for help file
    Friend Const REGVAL_SZ_LICENSESERVER_STORAGEPATH As String = "StoragePath"
    ''' <summary>
    ''' XMLPath, like HelpLocation and StoragePath, is a string name. SetpointExplorerSettings below
    ''' is the only name in the module marked BIN, for binary data.
    ''' </summary>
    Friend Const REGVAL_SZ_LICENSESERVER_XMLPATH As String = "XMLPath" ' Path key for license server XML file

    ' DE27606 Instrument Service- SetPoint Explorer Application requires administrator privileges to start
    '************************Reg Value for Setpoint Explorer Setting Added*******************************
    Friend Const REGVAL_BIN_SETPOINTEXPLORER As String = "SetpointExplorerSettings"
    '************************************************************************************

End Module
