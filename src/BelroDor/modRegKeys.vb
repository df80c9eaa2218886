''' <summary>
''' Holds string constants, in labeled groups, that name folders and stored settings values. There
''' is no code and no state here, and each name is defined once. Changing a constant's text
''' therefore changes the name every caller passes, all at once.
''' </summary>
Module modRegKeys

    ''' <summary>
    ''' The first seven constants are bare folder names with no separators or drive, so each is a
    ''' single path segment.
    ''' </summary>
    Public Const DATAFILES_PATH As String = "Data"
    Public Const PACKETFILES_PATH As String = "Packets"
    Public Const CONFIGURATION_PATH As String = "Configuration"
    Public Const ASSAYFILES_PATH As String = "Assays"
    Public Const METHODFILES_PATH As String = "Method"
    Public Const SECURE_DEMOFILES_PATH As String = "Demo Templates"
    Public Const NON_SECURE_DEMOFILES_PATH As String = "demo"

#Region " Root level members"


    ''' <summary>
    ''' The constant names carry a marker after REGVAL_ (STR, DW or SZ), but the string values are
    ''' only the bare names.
    ''' </summary>
    Public Const REGVAL_STR_INSTALLDIRECTORY As String = "InstallDirectory"
    Public Const REGVAL_STR_HELP As String = "Help"
    Public Const REGVAL_STR_REQDFIRMWAREVERSION As String = "ReqdFirmwareVersion"
    Public Const REGVAL_STR_REQDFIRMWAREFILE As String = "ReqdFirmwareFile"
    Public Const REGVAL_DW_AUTORUN As String = "AutoRun"
    Public Const REGVAL_STR_CELLULAR_CLAMSHELLS As String = "CellularClamShells"
    Public Const REGVAL_STR_MOLECULAR_CLAMSHELLS As String = "MolecluarClamShells"
    Public Const REGVAL_STR_DEFAULT_MOLECULAR_ASSAY_TO_RUN As String = "DefaultMolAssayToRun"
    Public Const REGVAL_STR_DEFAULT_CELLULAR_ASSAY_TO_RUN As String = "DefaultCellAssayToRun"
    Public Const REGVAL_STR_DEFAULT_DEMO_ASSAY_TO_RUN As String = "DefaultDemoAssayToRun"
    Public Const REGVAL_STR_DATAFILEFORMAT As String = "DataFileFormat"

#End Region

#Region " Defaults member"

    Public Const REGVAL_DW_DEFAULTDIR As String = "DefaultDir"

#End Region

#Region " FileNaming member"

    Public Const REGVAL_DW_DAILYDIRECTORY As String = "DailyDirectory"

    Public Const REGVAL_DW_FILENAMESERIALNO As String = "FileNameSerialNo"
    Public Const REGVAL_DW_FILENAMEASSAYCLASSNAME As String = "FileNameAssayClassName"
    Public Const REGVAL_DW_FILENAMEDATE As String = "FileNameDate"
    Public Const REGVAL_DW_FILENAMETIME As String = "FileNameTime"
    Public Const REGVAL_DW_FILENAMEPREFIX As String = "FileNamePrefix"

    Public Const REGVAL_STR_PREFIX As String = "Prefix"
#End Region

#Region " Packet Files member"

    Public Const REGVAL_DW_LIMITPACKETFILESSIZE As String = "LimitPacketFilesSize"
    Public Const REGVAL_DW_PACKETFILESSIZE As String = "PacketFilesSize"

#End Region

#Region " UI settings"

    Public Const REGVAL_DW_USER_DEFINED_INSTRUMENT_PANES = "NoOfInstrumentPanes"
    Public Const REGVAL_SZ_APP_STYLE_SHEET As String = "AppStyleSheet"

#End Region

#Region " Assay Load Options"
    Public Const REGVAL_STR_RECENT_ASSAY = "RecentAssay"
    Public Const REGVAL_STR_CUSTOMDIR = "CustomDir"

#End Region

#Region " Instrument Diagnostics settings"

    Public Const REGVAL_STR_INSTRUMENT_PANE_DEFAULT_SETTINGS = "DefaultInstrumentPaneSettings"
    Public Const REGVAL_STR_INSTRUMENT_CRASH_RECOVERY_SETTINGS = "DefaultCrashRecoverySettings"

#End Region

#Region " IoContex"

    Public Const REGVAL_SZ_INST_CONTEXT_OPEN_FILE_PATH As String = "InstContextOpenFilePath"

#End Region

End Module
