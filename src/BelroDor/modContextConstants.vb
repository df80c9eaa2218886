Option Strict Off
Option Explicit On

''' <summary>
''' Types and command ids of the Instrument context that no library declares.
''' </summary>
Module modContextConstants

    ''' <summary>
    ''' Log entries of the context. Items below 8 belong to a connection's run (AddLogItem looks up
    ''' the pane); the recovery items take the chipset that the caller hands in.
    ''' </summary>
    Public Enum enumRunLogItemType
        enum_RUN_STARTED = 0
        enum_RUN_COMPLETE = 1
        enum_RUN_ABORTED = 2
        enum_ERROR_IN_STARING_RUN = 3
        enum_ERROR_INSTRUMENT = 4
        enum_INSTRUMNET_INFO = 5
        enum_INSTRUMENT_OFFLINE = 6
        enum_INSTRUMENT_ONLINE = 7
        enum_CRASH_RECOVERY_STARTED = 8
        enum_CRASH_RECOVERY_ENDED = 9
        enum_CRASH_RECOVERY_RUN_OVER = 10
    End Enum

    ''' <summary>The context's tabs; the diagnostics tab is 1.</summary>
    Public Enum ContextTabConstants
        TAB_SINGLE = 0
        TAB_DIAGNOSTICS = 1
        TAB_LOGBOOK = 2
    End Enum

    ''' <summary>Board commands a pane may hold; the PM_RD* commands read board values.</summary>
    Public Enum enumBoardCmds
        PM_NONE = 0
        PM_RDMAINPS_IT
        PM_RDCOOLPS_IT
        PM_RDMBPSSPY_IT
        PM_RDMBTEMPSPY_IT
        PM_RDINLTPSSPY_IT
        PM_RDCHIPTEMPSPY_IT
        PM_RDCHIPPRESSPY1_IT
        PM_RDCHIPPRESSPY2_IT
        PM_RDPUMPACTUATORSPY_IT
        PM_RDCASSTEMPSPY_IT
    End Enum

    ''' <summary>Node types of HandleDisplayModeChangeEvent: 0 the root, 1 the current instrument.</summary>
    Public Const NODE_TYPE_ROOT As Integer = 0
    Public Const NODE_TYPE_INSTRUMENT As Integer = 1

    ''' <summary>Menu ids and UI component events of the context that no library names.</summary>
    Public Const UIF_COMMAND_SELECT_COLLECTION As Integer = 505
    Public Const UIF_STANDARD_MENUCMD_SetPressure As Integer = 506
    Public Const UIF_BANDID_INSTRUMENT_PANES As Short = 507
    Public Const UIF_CMDID_SHOW_COLLECTION_VIEW As Integer = 4012
    Public Const UIF_CMDID_SELECT_INSTRUMENT_PANES As Integer = 4013
    Public Const UIF_CMDID_RUNCOMPLETEDEVENT As Integer = 4014

End Module
