''' <summary>
''' Help context numbers are gathered here as Integer constants, one per screen, menu command,
''' dialog or control. Each value packs its position into decimal digits: the leading digits pick a
''' section, the next group of four digits a subsection, and the last four digits an item. For
''' example, IDH_UI_FRAMEWORK_FILE_OPEN = 100010010 = 100000000 (UI framework section) + 1 × 10000
''' (File menu subsection) + 10 (item). The constants read nothing and change nothing, so there is
''' no state and no call order. Adding an entry only means choosing a value that no other constant
''' holds.
''' </summary>
Module modHelpIds
    ''' <summary>
    ''' Holds the same value as IDH_EVENT_LOG_GENERAL further down, so code that compares help IDs
    ''' cannot tell the two apart. Adding 10000 to it gives 1000010000, which is the value of
    ''' IDH_EVENT_LOG_SPECIFIC_EVENTS_START.
    ''' </summary>
    Public Const IDH_ERROR_BASE_HELP_ID As Integer = 1000000000  ' 0x3B9ACA00
    ''' <summary>
    ''' Has the value of the HTML Help API command of the same name (0x0000). That command opens a
    ''' topic by its path inside the compiled help file, not by a number.
    ''' </summary>
    Public Const HH_DISPLAY_TOPIC As Integer = &H0
    ''' <summary>
    ''' Has the value of the HTML Help API command HH_HELP_CONTEXT (0x000F). With this command the
    ''' data argument is a numeric context ID, which is the kind of value every IDH_ constant in
    ''' this module holds.
    ''' </summary>
    Public Const HH_HELP_CONTEXT As Integer = 15

    ''' <summary>
    ''' Section: General
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_GENERAL As Integer = 100000000  ' 0x5F5E100


    ''' <summary>
    ''' Section: File-Menu
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_FILE_OPEN As Integer = 100010010
    ''' <summary>
    ''' The File menu is subsection 1 of section 100000000, with items spaced by 10. For example,
    ''' 100010020 splits into 100000000 + 10000 + 20. The spacing leaves gaps, so REVERT can take
    ''' item 25 between SAVE (20) and SAVE_AS (30) without renumbering anything.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_FILE_SAVE As Integer = 100010020
    Public Const IDH_UI_FRAMEWORK_REVERT As Integer = 100010025
    Public Const IDH_UI_FRAMEWORK_FILE_SAVE_AS As Integer = 100010030
    ''' <summary>
    ''' Item 35 fits into the gap between SAVE_AS (30) and CLOSE (40).
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_FILE_SAVE_SELECTED_SAMPLE As Integer = 100010035
    Public Const IDH_UI_FRAMEWORK_FILE_CLOSE As Integer = 100010040
    Public Const IDH_UI_FRAMEWORK_FILE_CLOSE_ALL As Integer = 100010050
    Public Const IDH_UI_FRAMEWORK_IMPORT As Integer = 100010060
    Public Const IDH_UI_FRAMEWORK_EXPORT As Integer = 100010070
    Public Const IDH_UI_FRAMEWORK_PAGE_SETUP As Integer = 100010080
    Public Const IDH_UI_FRAMEWORK_PRINT As Integer = 100010090
    Public Const IDH_UI_FRAMEWORK_RECENT_FILE_LIST As Integer = 100010100
    ''' <summary>
    ''' CHANGE_USER through UNLOCK_DIALOG use items 101 to 104. These fall inside the gap of 10
    ''' between RECENT_FILE_LIST (100) and EXIT (110), so at most nine entries can ever go there.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_CHANGE_USER As Integer = 100010101
    Public Const IDH_UI_FRAMEWORK_CHANGE_PASSWORD As Integer = 100010102
    Public Const IDH_UI_FRAMEWORK_LOCK As Integer = 100010103
    Public Const IDH_UI_FRAMEWORK_UNLOCK_DIALOG As Integer = 100010104
    Public Const IDH_UI_FRAMEWORK_EXIT As Integer = 100010110

    ''' <summary>
    ''' Section: New File menu
    ''' Subsection: Contexts
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_INSTRUMENT_CONTEXT As Integer = 100020010
    ''' <summary>
    ''' The New File menu contexts make up subsection 2 (100020000 + item). The item numbers run
    ''' from 10 to 60 in steps of 10.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_DATA_CONTEXT As Integer = 100020020
    Public Const IDH_UI_FRAMEWORK_VALIDATION_CONTEXT As Integer = 100020030
    Public Const IDH_UI_FRAMEWORK_COMPARISON_CONTEXT As Integer = 100020040
    Public Const IDH_UI_FRAMEWORK_METHOD_CONTEXT As Integer = 100020050
    ''' <summary>
    ''' ASSAY_CONTEXT takes item 55, between METHOD_CONTEXT (50) and SYSTEM_CONTEXT (60), so the
    ''' neighbouring items keep their numbers.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_ASSAY_CONTEXT As Integer = 100020055
    Public Const IDH_UI_FRAMEWORK_SYSTEM_CONTEXT As Integer = 100020060
    ''' <summary>
    ''' Section: View-Menu
    ''' Subsection: Contexts
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_VIEW_ELECTROPHEROGRAM As Integer = 100030010
    ''' <summary>
    ''' The View menu is subsection 3. CONTEXT_BAR (25) and GENERAL_PROPERTIES (26) both sit between
    ''' GEL (20) and TREE_VIEW (30), which leaves items 27 to 29 free in that gap.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_VIEW_GEL As Integer = 100030020
    Public Const IDH_UI_FRAMEWORK_VIEW_CONTEXT_BAR As Integer = 100030025
    Public Const IDH_UI_FRAMEWORK_VIEW_GENERAL_PROPERTIES As Integer = 100030026
    Public Const IDH_UI_FRAMEWORK_VIEW_TREE_VIEW As Integer = 100030030
    Public Const IDH_UI_FRAMEWORK_VIEW_LOWER_PANEL As Integer = 100030040
    Public Const IDH_UI_FRAMEWORK_VIEW_HISTOGRAM As Integer = 100030050
    Public Const IDH_UI_FRAMEWORK_VIEW_DOT_PLOT As Integer = 100030060

    ''' <summary>
    ''' Section: Assay Menu
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_ASSAYS As Integer = 100040010


    ''' <summary>
    ''' Section: Windows Menu
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_WINDOWS As Integer = 100060010

    ''' <summary>
    ''' Section: Help Menu
    ''' Context: UI Framework
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_HELP_ABOUT As Integer = 100070010
    ''' <summary>
    ''' The Help menu is subsection 7. The Assay menu uses subsection 4 and the Windows menu
    ''' subsection 6, while no UI framework constant here uses subsection 5.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_HELP_CONTENTS_AND_INDEX As Integer = 100070020
    Public Const IDH_UI_FRAMEWORK_HELP_REGISTRATION As Integer = 100070030
    Public Const IDH_UI_FRAMEWORK_BIOANALYZER_ONLINE As Integer = 100070040
    Public Const IDH_UI_FRAMEWORK_BIOANALYZER_USER_FORUM As Integer = 100070050
    Public Const IDH_UI_FRAMEWORK_ONLINE_STORE As Integer = 100070060

    ''' <summary>
    ''' Section: UI Framework Classes
    ''' Class: CTallalorUIFrameworkContextBar
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_CONTEXT_BAR As Integer = 100080010
    ''' <summary>
    ''' The framework classes form subsection 8 of the UI section, with items 10 to 60 in steps of
    ''' 10, one per bar, view or control.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_MENU_BAR As Integer = 100080020
    Public Const IDH_UI_FRAMEWORK_TOOLBAR As Integer = 100080030
    Public Const IDH_UI_FRAMEWORK_STATUS_BAR As Integer = 100080040
    Public Const IDH_UI_FRAMEWORK_TREE_VIEW As Integer = 100080050
    Public Const IDH_UI_FRAMEWORK_CHIP_CONTROL As Integer = 100080060

    ''' <summary>
    ''' Section: UI Framework Dialogs
    ''' </summary>

    Public Const IDH_UI_FRAMEWORK_DATA_PRINT_DIALOG As Integer = 100090000
    ''' <summary>
    ''' The framework dialogs use subsection 9. DATA_PRINT_DIALOG takes item 0 (100090000), so that
    ''' subsection starts at the subsection value itself and not at item 10.
    ''' </summary>
    Public Const IDH_UI_FRAMEWORK_REPORT_PREVIEW_DIALOG As Integer = 100090010
    '•	This title will be inserted in the done dialog at the exit of 2100 Expert
    Public Const IDH_UI_FRAMEWORK_2100_EXPERT_CLOSE_DIALOG As Integer = 100090020
    '•	Help-About dialog box
    Public Const IDH_UI_FRAMEWORK_ABOUT_2100_EXPERT_DIALOG As Integer = 100090030

    ''' <summary>
    ''' Section: Assay Dialogs
    ''' Class: CTallalorSetpointExplorerDlg
    ''' </summary>
    Public Const IDH_ASSAY_PROPERTIES_GENERAL As Integer = 200000000  ' 0xBEBC200
    ''' <summary>
    ''' The Assay dialogs section has base 200000000. The setpoint explorer is subsection 1,
    ''' overview 2, ladder and analysis 3, and import 4, each starting at item 10.
    ''' </summary>
    Public Const IDH_ASSAY_PROPERTIES_SETPOINT_EXPLORER_GENERAL As Integer = 200010010
    Public Const IDH_ASSAY_PROPERTIES_SETPOINT_EXPLORER_DEFAULTS As Integer = 200010020
    Public Const IDH_ASSAY_PROPERTIES_SETPOINT_EXPLORER_CANCEL As Integer = 200010030
    Public Const IDH_ASSAY_PROPERTIES_OVERVIEW As Integer = 200020010
    Public Const IDH_ASSAY_PROPERTIES_LADDER As Integer = 200030010
    Public Const IDH_ASSAY_PROPERTIES_ANALYSIS As Integer = 200030020
    Public Const IDH_ASSAY_PROPERTIES_IMPORT_SETPOINTS As Integer = 200040010

    ''' <summary>
    ''' Section: Workflow Dialogs
    ''' </summary>
    Public Const IDH_WORKFLOW_APPROVE_CURRENT_WORKFLOW As Integer = 220010000
    ''' <summary>
    ''' The workflow IDs use base 220000000, which falls between the assay section (200000000) and
    ''' the general properties section (250000000). No GENERAL constant for that base is declared,
    ''' and the items here start at 0 (220010000).
    ''' </summary>
    Public Const IDH_WORKFLOW_REJECT_CURRENT_WORKFLOW As Integer = 220010010
    Public Const IDH_WORKFLOW_REVOKE_FINALIZATION As Integer = 220010020

    ''' <summary>
    ''' Section: General Properties
    ''' Class: CTallalorGeneralPropertiesDialog
    ''' </summary>
    Public Const IDH_GENERAL_PROPERTIES_GENERAL As Integer = 250000000  ' 0xEE6B280
    ''' <summary>
    ''' General Properties has base 250000000, and its four pages are items 10 to 40 of subsection
    ''' 1.
    ''' </summary>
    Public Const IDH_GENERAL_PROPERTIES_STUDY_INFO As Integer = 250010010
    Public Const IDH_GENERAL_PROPERTIES_INSTRUMENT_INFO As Integer = 250010020
    Public Const IDH_GENERAL_PROPERTIES_REPORTING_INFO As Integer = 250010030
    Public Const IDH_GENERAL_PROPERTIES_WORKFLOW_INFORMATION As Integer = 250010040

    ''' <summary>
    ''' Section: Chip Summary Properties
    ''' Class: CTallalorChipSummaryPropertiesDialog
    ''' </summary>
    Public Const IDH_CHIP_SUMMARY_GENERAL As Integer = 300000000  ' 0x11E1A300
    ''' <summary>
    ''' Chip Summary has base 300000000. The information pages share subsection 1, while standard
    ''' curve, calibration curve, import/export and sample approval each take their own subsection
    ''' (2 to 5).
    ''' </summary>
    Public Const IDH_CHIP_SUMMARY_OVERVIEW As Integer = 300010010
    Public Const IDH_CHIP_SUMMARY_SAMPLE_INFORMATION As Integer = 300010020
    Public Const IDH_CHIP_SUMMARY_STUDY_INFORMATION As Integer = 300010030
    Public Const IDH_CHIP_SUMMARY_INSTRUMENT_INFORMATION As Integer = 300010040
    Public Const IDH_CHIP_SUMMARY_STANDARD_CURVE As Integer = 300020010
    Public Const IDH_CHIP_SUMMARY_CALIBRATION_CURVE As Integer = 300030010
    Public Const IDH_CHIP_SUMMARY_IMPORT As Integer = 300040010
    Public Const IDH_CHIP_SUMMARY_EXPORT As Integer = 300040020
    Public Const IDH_CHIP_SUMMARY_SAMPLE_APPROVAL As Integer = 300050010

    ''' <summary>
    ''' Section: Gel Property Page
    ''' Class: CTallalorGelPropertyPage
    ''' </summary>
    Public Const IDH_GEL_GENERAL As Integer = 410000000
    ''' <summary>
    ''' The 400 million range holds sibling property pages told apart by the second digit: gel
    ''' 410000000, electropherogram 420000000 and result flagging 430000000. A new page could take
    ''' 440000000 without touching these.
    ''' </summary>
    Public Const IDH_GEL_RESULT_TABLE As Integer = 410010010
    Public Const IDH_GEL_PEAK_TABLE As Integer = 410010020
    Public Const IDH_GEL_FRAGMENT_TABLE As Integer = 410010030
    Public Const IDH_GEL_REGION_TABLE As Integer = 410010040
    Public Const IDH_GEL_GENERAL_TABLE_HANDLING As Integer = 410010050
    Public Const IDH_GEL_PREVIOUS As Integer = 410020010
    ''' <summary>
    ''' The gel navigation and zoom commands are subsection 2 (410020000 + item). The setpoint
    ''' explorer is subsection 3 and the scaling and export commands are subsection 4.
    ''' </summary>
    Public Const IDH_GEL_GEL_NEXT As Integer = 410020020
    Public Const IDH_GEL_GEL_UNDO_ZOOM As Integer = 410020030
    Public Const IDH_GEL_GEL_UNDO_ZOOM_COMPLETELY As Integer = 410020040
    Public Const IDH_GEL_GEL_GEL_COLOR As Integer = 410020050
    Public Const IDH_GEL_SETPOINT_EXPLORER As Integer = 410030010
    Public Const IDH_GEL_SCALING As Integer = 410040010
    Public Const IDH_GEL_GLOBAL_SCALE As Integer = 410040020
    Public Const IDH_GEL_INDIVIDUAL_SCALE As Integer = 410040030
    Public Const IDH_GEL_SELECTED_SCALE As Integer = 410040040
    Public Const IDH_GEL_ENHANCE_RNA_VIEW As Integer = 410040050
    Public Const IDH_GEL_SHOW_SIZES_TIME As Integer = 410040060
    Public Const IDH_GEL_COPY_GEL As Integer = 410040070
    Public Const IDH_GEL_SAVE_GEL As Integer = 410040080


    ''' <summary>
    ''' Section: Electropherogram Property Page
    ''' Class: CTallalorElectropherogramPropertyPage
    ''' </summary>
    Public Const IDH_ELECTROPHEROGRAM_GENERAL As Integer = 420000000
    ''' <summary>
    ''' The electropherogram toolbar commands are subsection 1 and start at item 0 (420010000),
    ''' unlike the gel page, whose subsection items start at 10.
    ''' </summary>
    Public Const IDH_ELECTROPHEROGRAM_PREVIOUS As Integer = 420010000
    Public Const IDH_ELECTROPHEROGRAM_NEXT As Integer = 420010010
    Public Const IDH_ELECTROPHEROGRAM_SINGLE_WELL As Integer = 420010020
    Public Const IDH_ELECTROPHEROGRAM_ALL_WELLS As Integer = 420010030
    Public Const IDH_ELECTROPHEROGRAM_UNDO_ZOOM As Integer = 420010040
    Public Const IDH_ELECTROPHEROGRAM_UNDO_ALL As Integer = 420010050
    Public Const IDH_ELECTROPHEROGRAM_GRAPH_MODE As Integer = 420010060
    Public Const IDH_ELECTROPHEROGRAM_LINK_GRAPHS As Integer = 420010070
    Public Const IDH_ELECTROPHEROGRAM_SHOW_DATA_POINTS As Integer = 420010080
    Public Const IDH_ELECTROPHEROGRAM_GRADIENT As Integer = 420010090
    Public Const IDH_ELECTROPHEROGRAM_GRID As Integer = 420010100
    Public Const IDH_ELECTROPHEROGRAM_COPY_ELECTROPHEROGRAM As Integer = 420010110
    ''' <summary>
    ''' COPY_GEL_LANE uses item 115, in the gap between COPY_ELECTROPHEROGRAM (110) and SAVE_TO_FILE
    ''' (120).
    ''' </summary>
    Public Const IDH_ELECTROPHEROGRAM_COPY_GEL_LANE As Integer = 420010115
    Public Const IDH_ELECTROPHEROGRAM_SAVE_TO_FILE As Integer = 420010120
    Public Const IDH_ELECTROPHEROGRAM_MANUAL_INTEGRATION As Integer = 420010130
    Public Const IDH_ELECTROPHEROGRAM_AUTOMATIC_INTEGRATION As Integer = 420010140
    Public Const IDH_ELECTROPHEROGRAM_PEAK_DESCRIPTION As Integer = 420010150
    Public Const IDH_ELECTROPHEROGRAM_OVERLAID_SAMPLES As Integer = 420010160
    Public Const IDH_ELECTROPHEROGRAM_RESULT_TABLE As Integer = 420020010
    Public Const IDH_ELECTROPHEROGRAM_PEAK_TABLE As Integer = 420020020
    Public Const IDH_ELECTROPHEROGRAM_FRAGMENT_TABLE As Integer = 420020030
    Public Const IDH_ELECTROPHEROGRAM_REGION_TABLE As Integer = 420020040
    Public Const IDH_ELECTROPHEROGRAM_LEGEND As Integer = 420020050
    Public Const IDH_ELECTROPHEROGRAM_GEL_LANE As Integer = 420030010
    Public Const IDH_ELECTROPHEROGRAM_SETPOINT_EXPLORER As Integer = 420040010
    Public Const IDH_ELECTROPHEROGRAM_SCALE_TO_SELECTED_SIGNAL As Integer = 420040020
    Public Const IDH_ELECTROPHEROGRAM_SCALE_TO_PEAK As Integer = 420040030
    Public Const IDH_ELECTROPHEROGRAM_EXCLUDE_PEAK As Integer = 420040040
    Public Const IDH_ELECTROPHEROGRAM_SET_MANUAL_LOWER_UPPER_MARKER As Integer = 420040050
    ''' <summary>
    ''' In subsection 4 no constant takes item 60, so the values jump from 420040050 to 420040070.
    ''' The name is used as declared.
    ''' </summary>
    Public Const IDH_ELECTROPHEROGRAM_CALBRATE_PROTEIN As Integer = 420040070
    Public Const IDH_ELECTROPHEROGRAM_SET_MANUAL_CALIBRATION_PROTEIN As Integer = 420040080
    Public Const IDH_ELECTROPHEROGRAM_LADDER_PEAK As Integer = 420050010
    Public Const IDH_ELECTROPHEROGRAM_ENHANCE_RNA_VIEW As Integer = 420060010
    Public Const IDH_ELECTROPHEROGRAM_AUTOMATIC_ANALYSIS As Integer = 420070010
    Public Const IDH_ELECTROPHEROGRAM_PAUSE_AUTOMATIC_ANALYSIS As Integer = 420070020
    Public Const IDH_ELECTROPHEROGRAM_DONT_ANALYZE As Integer = 420070030
    Public Const IDH_ELECTROPHEROGRAM_SHOW_SIZES_TIME As Integer = 420070040


    ''' <summary>
    ''' Section: Result Flagging Property Page
    ''' Class: CTallalorResultFlaggingPropertyPage
    ''' </summary>
    Public Const IDH_RESULT_FLAGGING_GENERAL As Integer = 430000000
    ''' <summary>
    ''' FORMS_MODE and EDITOR_MODE take 430010001 and 430010002, right after IMPORT_RULES
    ''' (430010000), which is declared two lines below. Declaration order here does not follow
    ''' numeric order, so free values must be checked by number, not by position in the list.
    ''' </summary>
    Public Const IDH_RESULT_FLAGGING_FORMS_MODE As Integer = 430010001
    Public Const IDH_RESULT_FLAGGING_EDITOR_MODE As Integer = 430010002
    Public Const IDH_RESULT_FLAGGING_IMPORT_RULES As Integer = 430010000
    Public Const IDH_RESULT_FLAGGING_EXPORT_RULES As Integer = 430010010
    Public Const IDH_RESULT_FLAGGING_NEW_RULE As Integer = 430010020
    Public Const IDH_RESULT_FLAGGING_DELETE_RULE As Integer = 430010030
    Public Const IDH_RESULT_FLAGGING_MOVE_RULE_UP As Integer = 430010040
    Public Const IDH_RESULT_FLAGGING_MOVE_RULE_DOWN As Integer = 430010050
    Public Const IDH_RESULT_FLAGGING_COPY_RULE As Integer = 430010060
    Public Const IDH_RESULT_FLAGGING_RESET_FORM As Integer = 430010070
    Public Const IDH_RESULT_FLAGGING_APPLY_RULES As Integer = 430010080
    Public Const IDH_RESULT_FLAGGING_TARGET_MODE As Integer = 430010090
    Public Const IDH_RESULT_FLAGGING_NORMAL_MODE As Integer = 430010100
    ''' <summary>
    ''' The pattern commands form subsection 3 of result flagging (430030000 + item). The rule
    ''' commands form subsection 1, and subsection 2 holds only SELECT_FORM.
    ''' </summary>
    Public Const IDH_RESULT_FLAGGING_NEW_PATTERN As Integer = 430030010
    Public Const IDH_RESULT_FLAGGING_DELETE_PATTERN As Integer = 430030020
    Public Const IDH_RESULT_FLAGGING_DELETE_ALL_PATTERNS As Integer = 430030030
    Public Const IDH_RESULT_FLAGGING_MOVE_PATTERN_UP As Integer = 430030040
    Public Const IDH_RESULT_FLAGGING_MOVE_PATTERN_DOWN As Integer = 430030050
    ''' <summary>
    ''' SELECT_FORM is 430020000. Numerically it sits between the rule group (subsection 1) and the
    ''' pattern group (subsection 3), even though it is declared last.
    ''' </summary>
    Public Const IDH_RESULT_FLAGGING_SELECT_FORM As Integer = 430020000

    ''' <summary>
    ''' Section: Logbook Property Page
    ''' Class: CTallalorLogbookPropertyPage
    ''' </summary>
    Public Const IDH_LOGBOOK_GENERAL As Integer = 500000000  ' 0x1DCD6500
    ''' <summary>
    ''' Logbook has base 500000000. The run logbook is subsection 1 item 10, and the system logbook
    ''' below is subsection 2 item 20, not item 10.
    ''' </summary>
    Public Const IDH_LOGBOOK_RUN_LOGBOOK As Integer = 500010010
    Public Const IDH_LOGBOOK_SYSTEM_LOGBOOK As Integer = 500020020
    Public Const IDH_LOGBOOK_FILTER As Integer = 500030010
    Public Const IDH_LOGBOOK_FIND As Integer = 500030020
    Public Const IDH_LOGBOOK_RESET As Integer = 500030030
    ''' <summary>
    ''' The signature log and audit trail form subsection 5. The filter, find and reset commands use
    ''' subsection 3, and subsection 4 is not used here.
    ''' </summary>
    Public Const IDH_LOGBOOK_SIGNATURE_LOG As Integer = 500050010
    Public Const IDH_LOGBOOK_AUDIT_TRAIL As Integer = 500050020

    ''' <summary>
    ''' Section: Open/Save Files Dialog
    ''' </summary>
    Public Const IDH_FILE_OPEN_SAVE_DIALOG_DATA_CONTEXT_WITH_PREVIEW As Integer = 520010010
    ''' <summary>
    ''' The file dialogs use base 520000000, which has no GENERAL constant. Opening variants are
    ''' subsection 1 and saving variants subsection 2, each with items 10 and 20.
    ''' </summary>
    Public Const IDH_FILE_OPEN_SAVE_DIALOG_COMPARISON_CONTEXT As Integer = 520010020
    Public Const IDH_FILE_OPEN_SAVE_DIALOG_SAVE_FILES_IN_DATA_ASSAY_CONTEXT As Integer = 520020010
    Public Const IDH_FILE_OPEN_SAVE_DIALOG_SAVE_AS As Integer = 520020020

    ''' <summary>
    ''' Section: Save Selected Samples Dialog
    ''' </summary>
    Public Const IDH_SAVE_SELECTED_SAMPLES_DIALOG As Integer = 525010010

    ''' <summary>
    ''' Section: Export Dialogs
    ''' </summary>
    Public Const IDH_EXPORT_MOLECULAR_EXPORT_DIALOG As Integer = 530010010
    ''' <summary>
    ''' The export dialogs use base 530000000, subsection 1, with one item per export kind (10 and
    ''' 20).
    ''' </summary>
    Public Const IDH_EXPORT_FLOW_CYTOMETRY_EXPORT_DIALOG As Integer = 530010020

    ''' <summary>
    ''' The print dialogs use base 540000000. Each dialog takes its own subsection (1 to 5) at item
    ''' 10, for example 540030010 = 540000000 + 3 × 10000 + 10.
    ''' </summary>
    Public Const IDH_PRINT_PAGE_SETUP_DIALOG As Integer = 540010010
    Public Const IDH_PRINT_CELL_FILES_DIALOG As Integer = 540020010
    Public Const IDH_PRINT_MOLECULAR_FILES_DIALOG As Integer = 540030010
    Public Const IDH_PRINT_VALIDATION_PRINT_DIALOG As Integer = 540040010
    Public Const IDH_PRINT_DIAGNOSTICS_PRINT_DIALOG As Integer = 540050010

    ''' <summary>
    ''' Section: Signature Dialogs
    ''' </summary>
    Public Const IDH_SIGNATURE_DIALOG_ELECTRONIC_SIGNATURE As Integer = 550010010
    ''' <summary>
    ''' The workflow signature is 550020020 (subsection 2, item 20), while the electronic signature
    ''' is subsection 1, item 10.
    ''' </summary>
    Public Const IDH_SIGNATURE_DIALOG_WORKFLOW_SIGNATURE As Integer = 550020020

    ''' <summary>
    ''' Section: Sample Summary Tab
    ''' Class: CTallalorChipSetupTabPage
    ''' Subclass: CTallalorSampleListGeneralElementView
    ''' </summary>
    Public Const IDH_DATA_CONTEXT_GENERAL As Integer = 600000000  ' 0x23C34600


    ''' <summary>
    ''' Section: Histogram
    ''' Class: CTallalorHistogramView
    ''' </summary>
    Public Const IDH_HISTOGRAM_GENERAL As Integer = 610000000
    ''' <summary>
    ''' Histogram has base 610000000. Subsection 1 holds the view commands, 2 the result table
    ''' commands, 3 the marker and gate commands, and 4 the dialogs.
    ''' </summary>
    Public Const IDH_HISTOGRAM_PREVIOUS_SAMPLE As Integer = 610010010
    Public Const IDH_HISTOGRAM_NEXT_SAMPLE As Integer = 610010020
    Public Const IDH_HISTOGRAM_SINGLE_VIEW As Integer = 610010030
    Public Const IDH_HISTOGRAM_GRID_VIEW As Integer = 610010040
    Public Const IDH_HISTOGRAM_UNDO_ZOOM As Integer = 610010050
    Public Const IDH_HISTOGRAM_UNDO_ZOOM_COMPLETELY As Integer = 610010060
    Public Const IDH_HISTOGRAM_GRADIENT As Integer = 610010070
    Public Const IDH_HISTOGRAM_COPY_GRAPH_TO_CLIPBOARD As Integer = 610010080
    Public Const IDH_HISTOGRAM_COPY_GRAPH_TO_FILE As Integer = 610010090
    Public Const IDH_HISTOGRAM_SHOW_DATA_POINTS As Integer = 610010100
    Public Const IDH_HISTOGRAM_X_AXIS_LOG As Integer = 610010110
    Public Const IDH_HISTOGRAM_OVERLAID_SAMPLES As Integer = 610010120
    Public Const IDH_HISTOGRAM_CONFIGURE_MARKER As Integer = 610010130
    ''' <summary>
    ''' The result table commands restart their items at 10 inside subsection 2, so item numbers are
    ''' unique only within one subsection.
    ''' </summary>
    Public Const IDH_HISTOGRAM_HISTOGRAM_RESULT_TABLE As Integer = 610020010
    Public Const IDH_HISTOGRAM_EXPORT As Integer = 610020020
    Public Const IDH_HISTOGRAM_CONFIGURE_COLUMNS As Integer = 610020030
    Public Const IDH_HISTOGRAM_COPY_TO_CLIPBOARD As Integer = 610020040
    Public Const IDH_HISTOGRAM_INSERT_MARKER As Integer = 610030010
    Public Const IDH_HISTOGRAM_INSERT_MARKER_INTO_ALL_HISTOGRAMS As Integer = 610030020
    Public Const IDH_HISTOGRAM_INSERT_EXISTING_MARKER As Integer = 610030030
    Public Const IDH_HISTOGRAM_DELETE_MARKER As Integer = 610030040
    Public Const IDH_HISTOGRAM_GATE_IN_RED_HISTOGRAM As Integer = 610030050
    Public Const IDH_HISTOGRAM_INSERT_GATE_INTO_ALL_RED_HISTOGRAMS As Integer = 610030060
    Public Const IDH_HISTOGRAM_GATE_IN_BLUE_HISTOGRAM As Integer = 610030070
    Public Const IDH_HISTOGRAM_INSERT_GATE_INTO_ALL_BLUE_HISTOGRAMS As Integer = 610030080
    Public Const IDH_HISTOGRAM_REMOVE_GATE As Integer = 610030090
    ''' <summary>
    ''' The histogram dialogs have their own subsection 4, apart from the menu commands in
    ''' subsection 3 that open them, so a command and its dialog have different IDs.
    ''' </summary>
    Public Const IDH_HISTOGRAM_DIALOG_CONFIGURE_MARKER As Integer = 610040010
    Public Const IDH_HISTOGRAM_DIALOG_INSERT_EXISTING_MARKERS As Integer = 610040020
    Public Const IDH_HISTOGRAM_DIALOG_COPY_MARKER As Integer = 610040030
    Public Const IDH_HISTOGRAM_DIALOG_CONFIGURE_COLUMNS As Integer = 610040040



    ''' <summary>
    ''' Section: Dot Plot
    ''' Class: CTallalorDoPlotView
    ''' </summary>
    Public Const IDH_DOT_PLOT_GENERAL As Integer = 620000000
    ''' <summary>
    ''' Dot Plot has base 620000000. Items 10 to 90 of subsection 1 repeat the histogram's numbering
    ''' for the shared commands, so the two views differ only in the 610/620 prefix for these
    ''' commands.
    ''' </summary>
    Public Const IDH_DOT_PLOT_PREVIOUS_SAMPLE As Integer = 620010010
    Public Const IDH_DOT_PLOT_NEXT_SAMPLE As Integer = 620010020
    Public Const IDH_DOT_PLOT_SINGLE_VIEW As Integer = 620010030
    Public Const IDH_DOT_PLOT_GRID_VIEW As Integer = 620010040
    Public Const IDH_DOT_PLOT_UNDO_ZOOM As Integer = 620010050
    Public Const IDH_DOT_PLOT_UNDO_ZOOM_COMPLETELY As Integer = 620010060
    Public Const IDH_DOT_PLOT_GRADIENT As Integer = 620010070
    Public Const IDH_DOT_PLOT_COPY_GRAPH_TO_CLIPBOARD As Integer = 620010080
    Public Const IDH_DOT_PLOT_COPY_GRAPH_TO_FILE As Integer = 620010090
    Public Const IDH_DOT_PLOT_CONFIGURE_REGION As Integer = 620010100
    Public Const IDH_DOT_PLOT_COLOR_DOTS As Integer = 620010110
    Public Const IDH_DOT_PLOT_DOT_PLOT_RESULT_TABLE As Integer = 620020010
    Public Const IDH_DOT_PLOT_INSERT_REGION As Integer = 620030010
    Public Const IDH_DOT_PLOT_CANCEL_DRAW_REGION As Integer = 620030020
    Public Const IDH_DOT_PLOT_DELETE_REGION As Integer = 620030030
    Public Const IDH_DOT_PLOT_INSERT_REGION_INTO_ALL_DOTPLOTS As Integer = 620030040
    Public Const IDH_DOT_PLOT_INSERT_EXISTING_REGION As Integer = 620030050
    ''' <summary>
    ''' The gate commands continue the region items of subsection 3 at 60 to 80, after
    ''' INSERT_EXISTING_REGION (50).
    ''' </summary>
    Public Const IDH_DOT_PLOT_HORIZONTAL_GATE As Integer = 620030060
    Public Const IDH_DOT_PLOT_VERTICAL_GATE As Integer = 620030070
    Public Const IDH_DOT_PLOT_REMOVE_GATE As Integer = 620030080
    Public Const IDH_DOT_PLOT_DIALOG_CONFIGURE_REGION As Integer = 620040010
    Public Const IDH_DOT_PLOT_DIALOG_INSERT_EXISTING_REGION As Integer = 620040020
    Public Const IDH_DOT_PLOT_DIALOG_COPY_REGION As Integer = 620040030

    ''' <summary>
    ''' Section: Instrument Context
    ''' Class: CBelroDor
    ''' </summary>
    Public Const IDH_INSTRUMENT_CONTEXT_GENERAL As Integer = 700000000
    ''' <summary>
    ''' Instrument Context has base 700000000. The views are subsection 1, run controls 2,
    ''' instrument count 3, opening a file 4, windows 6 and firmware 7, with subsection 5 unused
    ''' here.
    ''' </summary>
    Public Const IDH_INSTRUMENT_CONTEXT_CHIP_SETUP As Integer = 700010010
    Public Const IDH_INSTRUMENT_CONTEXT_ELECTROPHEROGRAM As Integer = 700010020
    Public Const IDH_INSTRUMENT_CONTEXT_DOT_PLOT As Integer = 700010030
    Public Const IDH_INSTRUMENT_CONTEXT_START_STOP As Integer = 700020010
    Public Const IDH_INSTRUMENT_CONTEXT_ASSAY As Integer = 700020020
    ''' <summary>
    ''' METHODS takes item 25, between ASSAY (20) and DATA_FILE_LINK (30).
    ''' </summary>
    Public Const IDH_INSTRUMENT_CONTEXT_METHODS As Integer = 700020025
    Public Const IDH_INSTRUMENT_CONTEXT_DATA_FILE_LINK As Integer = 700020030
    Public Const IDH_INSTRUMENT_CONTEXT_COM_PORT As Integer = 700020040
    Public Const IDH_INSTRUMENT_CONTEXT_SINGLE_INSTRUMENT As Integer = 700030010
    Public Const IDH_INSTRUMENT_CONTEXT_MULTIPLE_INSTRUMENT As Integer = 700030020
    Public Const IDH_INSTRUMENT_CONTEXT_OPEN_FILE_TO_RUN As Integer = 700040010
    Public Const IDH_INSTRUMENT_CONTEXT_WINDOWS_ALL_INSTRUMENT As Integer = 700060010
    Public Const IDH_INSTRUMENT_CONTEXT_WINDOWS_INSTRUMENT_N As Integer = 700060020
    Public Const IDH_INSTRUMENT_CONTEXT_FIRMWARE_DOWNLOAD As Integer = 700070010

    ''' <summary>
    ''' Section: Hardwarediagnosis Context
    ''' Class: CTallalorHwDiagContext
    ''' </summary>
    Public Const IDH_HW_DIAGNOSIS_GENERAL As Integer = 710000000
    ''' <summary>
    ''' Hardware diagnosis has base 710000000, another two-digit prefix inside the 700 million
    ''' range. Its subsections begin at item 0 (710010000, 710020000, 710030000).
    ''' </summary>
    Public Const IDH_HW_DIAGNOSIS_TESTS_OVERVIEW As Integer = 710010000
    Public Const IDH_HW_DIAGNOSIS_START As Integer = 710020000
    Public Const IDH_HW_DIAGNOSIS_SELECT_ALL As Integer = 710020010
    Public Const IDH_HW_DIAGNOSIS_UNSELECT_ALL As Integer = 710020020
    Public Const IDH_HW_DIAGNOSIS_NEW As Integer = 710020030
    Public Const IDH_HW_DIAGNOSIS_OPEN As Integer = 710020040
    Public Const IDH_HW_DIAGNOSIS_RESULTS As Integer = 710030000
    Public Const IDH_HW_DIAGNOSIS_LOGBOOK As Integer = 710030010

    ''' <summary>
    ''' Section: Validationcontext
    ''' Class: CGalroLio
    ''' </summary>
    Public Const IDH_VALIDATION_CONTEXT_GENERAL As Integer = 800000000
    ''' <summary>
    ''' Validation has base 800000000. Commands are subsection 1, tabs and explorer nodes subsection
    ''' 2 (starting at item 0), and the print dialog subsection 3.
    ''' </summary>
    Public Const IDH_VALIDATION_CONTEXT_START_STOP As Integer = 800010010
    Public Const IDH_VALIDATION_CONTEXT_NEW As Integer = 800010020
    Public Const IDH_VALIDATION_CONTEXT_OPEN As Integer = 800010030
    Public Const IDH_VALIDATION_CONTEXT_PRINT As Integer = 800010040
    Public Const IDH_VALIDATION_CONTEXT_BASIC_CONFIGURATION_TAB As Integer = 800020000
    Public Const IDH_VALIDATION_CONTEXT_CONFIGURATION_TAB As Integer = 800020010
    Public Const IDH_VALIDATION_CONTEXT_RESULTS_TAB As Integer = 800020020
    Public Const IDH_VALIDATION_CONTEXT_EXPLORER_NODES As Integer = 800020030
    Public Const IDH_VALIDATION_CONTEXT_VALIDATION_PRINT_DIALOG As Integer = 800030000

    ''' <summary>
    ''' Section: Comparison Context
    ''' Class: CTallalorComparisonContext
    ''' </summary>
    Public Const IDH_COMPARISON_CONTEXT_GENERAL As Integer = 900000000  '     0x35A4E900
    ''' <summary>
    ''' Comparison has base 900000000. Each tab or dialog takes a whole subsection at item 0, so
    ''' 900030000 is subsection 3 and leaves items 1 to 9999 free beneath each one.
    ''' </summary>
    Public Const IDH_COMPARISON_CONTEXT_COMPARISON_SUMMARY As Integer = 900010000
    Public Const IDH_COMPARISON_CONTEXT_GEL_TAB As Integer = 900020000
    Public Const IDH_COMPARISON_CONTEXT_ELECTROPHEROGRAM_TAB As Integer = 900030000
    Public Const IDH_COMPARISON_CONTEXT_COMPARISON_PRINT_DIALOG As Integer = 900040000
    Public Const IDH_COMPARISON_CONTEXT_AUDIT_TRAIL_AND_SIGNATURE_LOG As Integer = 900050000

    ''' <summary>
    ''' Section: Eventlog
    ''' </summary>
    Public Const IDH_EVENT_LOG_GENERAL As Integer = 1000000000 '           0x3B9ACA00
    ''' <summary>
    ''' Equals IDH_EVENT_LOG_GENERAL plus 10000, which is subsection 1, item 0 of the event log
    ''' section.
    ''' </summary>
    Public Const IDH_EVENT_LOG_SPECIFIC_EVENTS_START As Integer = 1000010000

    ''' <summary>
    ''' Section: Systemcontext
    ''' </summary>
    Public Const IDH_SYSTEM_CONTEXT_GENERAL As Integer = 1100000000
    ''' <summary>
    ''' System Context has base 1100000000. The SWS settings share subsection 2 (items 0 to 40), and
    ''' archiving, import/export and logs take subsections 3, 4 and 5.
    ''' </summary>
    Public Const IDH_SYSTEM_CONTEXT_USERS_AND_ROLES As Integer = 1100010000
    Public Const IDH_SYSTEM_CONTEXT_SWS_DATA_FILES As Integer = 1100020000
    Public Const IDH_SYSTEM_CONTEXT_SWS_RUN_AND_RESULT As Integer = 1100020010
    Public Const IDH_SYSTEM_CONTEXT_SWS_AUTO_EXPORT As Integer = 1100020020
    Public Const IDH_SYSTEM_CONTEXT_SWS_DEFAULT_EXPORT_DIRECTORIES As Integer = 1100020030
    Public Const IDH_SYSTEM_CONTEXT_SWS_AUTOPRINT As Integer = 1100020040
    Public Const IDH_SYSTEM_CONTEXT_ARCHIVING As Integer = 1100030000
    Public Const IDH_SYSTEM_CONTEXT_DEARCHIVING As Integer = 1100030010
    Public Const IDH_SYSTEM_CONTEXT_IMPORT As Integer = 1100040000
    Public Const IDH_SYSTEM_CONTEXT_EXPORT As Integer = 1100040010
    Public Const IDH_SYSTEM_CONTEXT_SYSTEM_LOG_BOOK As Integer = 1100050000
    Public Const IDH_SYSTEM_CONTEXT_SIGNATURE_LOG As Integer = 1100050010
    Public Const IDH_SYSTEM_CONTEXT_AUDIT_TRAIL As Integer = 1100050020

    ''' <summary>
    ''' Section: Assaycontext
    ''' Class: CTallalorAssayContext
    ''' </summary>
    Public Const IDH_ASSAY_CONTEXT_GENERAL As Integer = 1200000000  '  0x47868C00

    ''' <summary>
    ''' Section: Methodcontext
    ''' Class: CTallalorMethodContext
    ''' </summary>
    Public Const IDH_METHOD_CONTEXT_GENERAL As Integer = 1250000000

    ''' <summary>
    ''' Section: About Box
    ''' </summary>
    Public Const IDH_ABOUT_BOX_GENERAL As Integer = 1300010010
    ''' <summary>
    ''' At 1300010020 this is the largest value here. Integer tops out at 2147483647, so a new
    ''' section base of 2200000000 or more cannot be declared As Integer; the constant expression
    ''' would be rejected at compile time.
    ''' </summary>
    Public Const IDH_ABOUT_BOX_MODULES As Integer = 1300010020
End Module
