' Decides whether an assay may start on an instrument connection, turns the result into user
' messages, and builds default data folders and file names for runs. Init must run first: it
' stores the registry accessor, the instrument control object and the feature permissions that the
' instance methods read. CanStartRun chains this file's compatibility, readiness, clamshell, chip,
' license and secure-mode checks and returns the first error it hits, and GetErrorString maps that
' code to text. GetDefaultDataFileName combines GetDefaultDataDirectory, which follows either
' registry settings or a secure-area layout built from the assay schema, with CreateDataFileName
' and AppendCounterPostfix, which assemble the name from parts switched on by registry flags.
Option Explicit On

Imports Interop.AgtFSProviderUtils
Imports Interop.DataAcqServer
Imports Interop.AgtRegAccess
Imports Interop.AgtDataContainer
Imports Interop.AgtUIFramework
Imports Interop.BioReader
Imports Interop.msxml4
Imports Interop.AgtLicenseAccess
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

Friend Class InstrumentUtilities
    Private m_clsRegAccess As CRegAccess
    ''' <summary>
    ''' Init sets this and m_DAQ from the same object: reader status and instrument options come
    ''' through m_DAQ, while ready state and details come through this interface.
    ''' </summary>
    Private m_ifcInstState As IDAQInstrumentState
    Private m_DAQ As InstrumentControl
    Private m_clsInstrFeat As CInstrumentFeatures
    Private m_ifcAppContext As IAgtAppContext
    ''' <summary>
    ''' GetCartridgeName returns these two names for clamshells found in the molecular and cellular
    ''' registry lists.
    ''' </summary>
    Private Const PRESSURE_CARTRIDGE As String = "Pressure"
    Private Const ELECTRODE_CARTRIDGE As String = "Electrode"


    Public Enum RequiredFirmwareVersionConstants
        RequiredFirmwareNotDefined
        RequiredFirmwareInstalled
        RequiredFirmwareNotInstalled
    End Enum

#Region " Public methods "

    ''' <summary>
    ''' Must be called before any instance method, because GetRegistryValue and every permission
    ''' check dereference the fields set here.
    ''' </summary>
    Public Sub Init(ByVal pDAQ As InstrumentControl, _
                    ByVal ifcAppContext As IAgtAppContext, _
                    ByVal clsInstrFeat As CInstrumentFeatures)

        m_ifcAppContext = ifcAppContext
        m_clsRegAccess = ifcAppContext.Registry
        m_DAQ = pDAQ
        m_ifcInstState = pDAQ
        m_clsInstrFeat = clsInstrFeat
    End Sub

    ''' <summary>
    ''' The checks run in a fixed order and the first failure is returned, so a chipset that fails
    ''' several checks reports only the earliest; INST_CONFIG_ERROR_NO means the run may start.
    ''' </summary>
    Public Function CanStartRun(ByVal clsInstPaneInfo As CInstPaneInfoClass) As modInstrumentUtility.enumInstConfigError

        Dim ifcChipset As IChipset = clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset
        Dim strClamShell As String = ""
        Dim strInstSN As String = ""
        Dim assayTypeID As TypeConstants
        Dim lngConnection As Integer
        Dim demoMode As Boolean

        ' With no chipset selected there is nothing to check, and this is reported as a selection
        ' error.
        If ifcChipset Is Nothing Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_SELECTION
        End If

        If Not m_clsInstrFeat.CanUserStartRun Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN
        End If

        ' Only data-type chipsets need the extra permission; other file types skip this check.
        If ifcChipset.FileType = FileTypeConstants.FILE_TYPE_DATA Then
            If Not m_clsInstrFeat.CanRunDataFile Then
                Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN_DATA_FILE
            End If
        End If

        demoMode = ifcChipset.Chips.First.AssayHeader.DemoMode()

        assayTypeID = ifcChipset.Type
        lngConnection = clsInstPaneInfo.ConnectionHandle

        ' A demo assay passes the compatibility check only on a connection of zero or below, and
        ' in that case the next branch returns success at once, skipping readiness, clamshell,
        ' chip, license and secure-mode checks. For example, a demo chipset on connection -1
        ' returns NO here, while a demo chipset on connection 3 has already failed as a selection
        ' error.
        If Not IsInstrumentCompatibleWithAssay(ifcChipset, lngConnection) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_SELECTION
        ElseIf (lngConnection <= 0 And demoMode) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NO
        ElseIf Not m_ifcInstState.GetReadyState(lngConnection) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_READY
        End If

        ' Only the fourth and fifth outputs are kept: the clamshell text and the instrument serial
        ' number used by the secure-mode check below.
        m_ifcInstState.GetDetails(lngConnection, "", "", strClamShell, strInstSN, "", "")

        ' IsAssayAndClamShellMatching returns True when the clamshell matches the list read for
        ' the other assay type, so True here means a wrong clamshell.
        If IsAssayAndClamShellMatching(assayTypeID, strClamShell) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_CLAMSHELL
        ElseIf Not IsChipDetected(lngConnection) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_CHIP_DETECTION
        ElseIf Not IsValidLicenseForRun(ifcChipset) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_LICENSE
        ElseIf (m_ifcAppContext.IsSecureMode AndAlso Not IsInstValidForRun(ifcChipset, strInstSN)) Then
            Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_VALIDATED
        End If

        Return modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NO

    End Function


    ''' <summary>
    ''' Searches the molecular list first, then the cellular one, and matches when a list entry
    ''' occurs anywhere in the clamshell text, ignoring case. With no match the clamshell text
    ''' itself is returned; an empty or Nothing input returns an empty string.
    ''' </summary>
    Public Function GetCartridgeName(ByVal strClamShell As String) As String

        Dim strArr As String()
        Dim i As Integer
        Dim blnClamShellFound As Boolean

        Dim strCartridgeName As String = ""

        If Not String.IsNullOrEmpty(strClamShell) Then
            blnClamShellFound = False
            strArr = Split(Convert.ToString(GetRegistryValue("MolecluarClamShells")), ",")

            For i = 0 To strArr.Length - 1
                If InStr(1, strClamShell, strArr(i), CompareMethod.Text) > 0 Then
                    blnClamShellFound = True
                    strCartridgeName = ELECTRODE_CARTRIDGE
                    Exit For
                End If
            Next

            If Not blnClamShellFound Then
                strArr = Split(Convert.ToString(GetRegistryValue("CellularClamShells")), ",")

                For i = 0 To strArr.Length - 1

                    If InStr(1, strClamShell, strArr(i), CompareMethod.Text) > 0 Then
                        blnClamShellFound = True
                        strCartridgeName = PRESSURE_CARTRIDGE
                        Exit For
                    End If
                Next
            End If

            If Not blnClamShellFound Then
                strCartridgeName = strClamShell
            End If

        End If

        GetCartridgeName = strCartridgeName

    End Function


    ''' <summary>
    ''' Outside secure mode the path comes only from registry settings: the install folder's Data
    ''' subfolder or a custom folder, optionally with a date subfolder. In secure mode the path is
    ''' built under the secured root from the assay's type, class and subclass names plus the assay
    ''' file name.
    ''' </summary>
    Public Function GetDefaultDataDirectory(ByVal dc As IAgtVespucciDC) As String

        Dim strDir As String
        Dim strPath As String
        Dim strRootDir As String
        Dim blnDailyDir As Boolean
        Dim strParentDir As String
        Dim blnDefaultDir As Boolean


        If Not m_ifcAppContext.IsSecureMode Then

            Convert.ToInt32(GetRegistryValue("DailyDirectory"))
            ' Only the value 1 turns on daily subfolders; any other number, or 0 from a missing
            ' value, leaves them off.
            blnDailyDir = IIf(Convert.ToInt32(GetRegistryValue("DailyDirectory")) = 1, True, False)
            blnDefaultDir = (Convert.ToInt32(GetRegistryValue("DefaultDir")) = 1)

            If blnDefaultDir Then
                strParentDir = System.IO.Path.Combine(Convert.ToString(GetRegistryValue("InstallDirectory")), "Data")
            Else
                strParentDir = Convert.ToString(GetRegistryValue("CustomDir"))
            End If

            If blnDailyDir Then
                ' The date folder is named year-month-day, so runs on different days go to
                ' different folders.
                strParentDir = System.IO.Path.Combine(strParentDir, VB6.Format(Now, "yyyy-mm-dd"))
            End If

            strPath = strParentDir

        Else

            ' The install directory is the fallback root when the secure configuration names no
            ' root.
            If String.IsNullOrEmpty(m_ifcAppContext.SecCabConfig.SecuredAreaRootDir) Then
                strRootDir = Convert.ToString(GetRegistryValue("InstallDirectory"))
            Else
                strRootDir = m_ifcAppContext.SecCabConfig.SecuredAreaRootDir
            End If

            ' Without a chipset there are no schema names to build from, so the root itself is
            ' returned.
            If dc.Chipset Is Nothing Then
                strPath = strRootDir
            Else
                strDir = GetDataDirInSecureMode(dc, strRootDir)

                ' The assay file name without extension becomes a last folder, so for root R, a
                ' molecular assay and file "Assay1.xsy" the result is
                ' R\Data\<class>\<subclass>\Assay1.
                strPath = System.IO.Path.Combine(strDir, System.IO.Path.GetFileNameWithoutExtension(dc.Chipset.Chips.First.AssayHeader.FileName()))

                ' The comparison is case-sensitive; only this exact workflow level ID adds the
                ' Development subfolder.
                If String.Compare(dc.Chipset.Method.CurrentWorkflowLevelID, "B58C0EC662DC48b8ABFCD7755016B679", False) = 0 Then
                    strPath = System.IO.Path.Combine(strPath, "Development")
                End If

            End If

        End If

        Return strPath

    End Function


    ''' <summary>
    ''' Returns a full path ending in ".xad". The folder is the pane's custom folder when set, with
    ''' a date subfolder if DailyDirectory is on, and otherwise GetDefaultDataDirectory's result.
    ''' </summary>
    Public Function GetDefaultDataFileName(ByVal clsInstPaneInfo As CInstPaneInfoClass) As String

        Dim strSerialNum As String = ""
        Dim blnDemoMode As Boolean

        Dim strFileName As String
        Dim strAssayTitle As String
        Dim strDataFilePath As String
        Dim strPrefix As String
        Dim strCustomDir As String
        Dim strClamShellSerialNo As String = ""


        blnDemoMode = clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.DemoMode
        strPrefix = clsInstPaneInfo.FilePrefix
        strCustomDir = clsInstPaneInfo.CustomDir

        ' Demo assays always use "00000" as serial. Without a demo or a connection the serial
        ' stays empty and CreateDataFileName puts "SRNUM" in its place.
        If blnDemoMode Then
            strSerialNum = "00000"
        ElseIf clsInstPaneInfo.ConnectionHandle <> NO_CONNECTION Then
            ' The fifth output of GetDetails is the same slot CanStartRun reads as the instrument
            ' serial number.
            m_ifcInstState.GetDetails(clsInstPaneInfo.ConnectionHandle, "", "", "", strClamShellSerialNo, "", "")
            strSerialNum = strClamShellSerialNo
        End If

        strAssayTitle = clsInstPaneInfo.IAssayPtr.AgtVespucciDC.Chipset.Chips.First.AssayHeader.Title()

        ' A prefix typed in the pane wins; the registry prefix is used only when the pane's is
        ' empty and FileNamePrefix is non-zero.
        If String.IsNullOrEmpty(strPrefix) Then

            If Convert.ToBoolean(Convert.ToInt32(GetRegistryValue("FileNamePrefix"))) Then
                strPrefix = Convert.ToString(GetRegistryValue("Prefix"))
            End If

        End If

        ' If user has not entered the directory in the custom directory field then 
        ' get the default directory
        strDataFilePath = GetDefaultDataDirectory(clsInstPaneInfo.IAssayPtr)

        ' If Daily Directory is selected then append today's date to the existing 
        ' data file path
        Dim dataPath As String
        ' The default directory is computed above even when a custom folder replaces it here.
        If Not String.IsNullOrEmpty(strCustomDir) Then
            If Convert.ToBoolean(Convert.ToInt32(GetRegistryValue("DailyDirectory"))) Then
                dataPath = System.IO.Path.Combine(strCustomDir, VB6.Format(Now(), "yyyy-mm-dd"))
            Else
                dataPath = strCustomDir
            End If
        Else
            dataPath = strDataFilePath
        End If

        ' Passing False makes CreateDataFileName use strPrefix as given instead of reading the
        ' prefix from the registry again.
        strFileName = CreateDataFileName(dataPath, strSerialNum, strAssayTitle, False, strPrefix)
        ' With a counter and no time stamp the name ends in a three-digit counter, for example
        ' "<prefix>_<title>_<serial>_<date>_001.xad".
        GetDefaultDataFileName = System.IO.Path.Combine(dataPath, String.Format("{0}.{1}", strFileName, "xad"))

    End Function

    ''' <summary>
    ''' Shared, so it needs no Init. strErrorToolTip is written only for the cases that set it and
    ''' keeps its incoming value otherwise; the clamshell and license tooltips are set only for the
    ''' TYPE_CA and TYPE_MO assay types.
    ''' </summary>
    Public Shared Function GetErrorString(ByVal lngInstConfigError As modInstrumentUtility.enumInstConfigError, _
                                  ByVal lngAssayType As TypeConstants, _
                                  ByVal lngPort As Integer, _
                                  ByRef strErrorToolTip As String) As String

        Dim strErrString As String = ""

        Select Case lngInstConfigError

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_CLAMSHELL
                strErrString = "Invalid clamshell selected."
                If lngAssayType = TypeConstants.TYPE_CA Then
                    strErrorToolTip = "Selected clamshell is invalid for a flow cytometry run."
                ElseIf lngAssayType = TypeConstants.TYPE_MO Then
                    strErrorToolTip = "Selected clamshell is invalid for a electrophoresis run."
                End If

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_LICENSE
                strErrString = "License not available."

                If lngAssayType = TypeConstants.TYPE_CA Then
                    strErrorToolTip = "License not available to run a flow cytometry assay"
                ElseIf lngAssayType = TypeConstants.TYPE_MO Then
                    strErrorToolTip = "License not available to run a electrophoresis assay"
                End If

            ' Not-ready has no text, so the caller gets an empty string, as it does for
            ' INST_CONFIG_ERROR_NO and any other unlisted code.
            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_READY

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_SELECTION
                strErrString = "Invalid port and assay combination."
                ' A positive port is a real connection, so the selection error there is taken to
                ' come from a demo assay; zero or below is the demo port.
                If lngPort > 0 Then
                    strErrorToolTip = "Demo assay cannot run on a non-demo port." + Environment.NewLine
                Else
                    strErrorToolTip = "Non-demo assay cannot run on a demo port." + Environment.NewLine
                End If
                strErrorToolTip = strErrorToolTip & "Please select a valid assay and port combination."

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_CHIP_DETECTION
                strErrString = "Chip Not Detected"
                strErrorToolTip = strErrString

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_VALIDATED
                strErrString = "Instrument is not valid for method run"
                strErrorToolTip = strErrString

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN
                strErrString = "User is not allowed to run"
                strErrorToolTip = strErrString

            Case modInstrumentUtility.enumInstConfigError.INST_CONFIG_ERROR_NOT_ALLOWED_TO_RUN_DATA_FILE
                strErrString = "User is not allowed to run data file"
                strErrorToolTip = strErrString

        End Select

        Return strErrString

    End Function

    ''' <summary>
    ''' Returns False for handle 0, or when no reader or no status is returned for the handle;
    ''' otherwise the status's ChipPresent flag.
    ''' </summary>
    Public Function IsChipDetected(ByVal hconn As Integer) As Boolean

        Dim pstat As IDAQReaderStatus
        Dim pReader As DAQBioReader

        If hconn <> 0 Then
            pReader = m_DAQ.GetReader(hconn)
            If Not pReader Is Nothing Then pstat = pReader.GetStatus()
            If Not pstat Is Nothing Then IsChipDetected = pstat.ChipPresent
        End If

    End Function

    ''' <summary>
    ''' Same lookup as IsChipDetected, returning the status's LidOpen flag.
    ''' </summary>
    Public Function IsLidOpen(ByVal hconn As Integer) As Boolean

        Dim pstat As IDAQReaderStatus
        Dim pReader As DAQBioReader

        If hconn <> 0 Then
            pReader = m_DAQ.GetReader(hconn)
            If Not pReader Is Nothing Then pstat = pReader.GetStatus()
            If Not pstat Is Nothing Then IsLidOpen = pstat.LidOpen
        End If
    End Function

    ''' <summary>
    ''' Returns True when a non-empty entry of the chosen list occurs in the clamshell text,
    ''' ignoring case. TYPE_CA reads the molecular list and TYPE_MO the cellular one; any other type
    ''' leaves strTemp Nothing and the result is False.
    ''' </summary>
    Public Function IsAssayAndClamShellMatching(ByVal eAssayType As TypeConstants, ByVal cs As String) As Boolean

        Dim strTemp As String = Nothing
        Dim strArr As String()
        Dim i As Integer

        Dim blnFound As Boolean = False

        If eAssayType = TypeConstants.TYPE_CA Then
            strTemp = Convert.ToString(GetRegistryValue("MolecluarClamShells"))
        ElseIf eAssayType = TypeConstants.TYPE_MO Then
            strTemp = Convert.ToString(GetRegistryValue("CellularClamShells"))
        End If

        ' If strTemp is empty or Nothing, Split yields a single empty entry. Empty entries,
        ' including one left by a trailing comma, are skipped: InStr would find an empty search
        ' string in any non-empty cs.
        strArr = Split(strTemp, ",")

        For i = 0 To strArr.Length - 1
            If strArr(i) <> "" AndAlso InStr(1, cs, strArr(i), CompareMethod.Text) > 0 Then
                blnFound = True
                Exit For
            End If
        Next
        IsAssayAndClamShellMatching = blnFound

    End Function

    ''' <summary>
    ''' Each part is added only when its registry flag is 1 and carries its own trailing underscore.
    ''' With prefix "LAB", class and serial flags on and date and time off, title "DNA" and serial
    ''' "12345" give "LAB_DNA_12345_" plus a counter such as "001".
    ''' </summary>
    Private Function CreateDataFileName(Optional ByVal strDirPath As String = "", _
                Optional ByVal strSerialNumber As String = "", Optional ByVal strAssayClassName As String = "", _
                Optional ByRef blnUsePrefix As Boolean = True, Optional ByVal strPrefix As String = "") As String

        Dim blnUsePre As Boolean
        Dim strPre As String
        Dim strAssay As String
        Dim strSrNo As String
        Dim strDate As String
        Dim strTime As String

        ' When blnUsePrefix is False the caller's prefix is used, even an empty one.
        If blnUsePrefix Then
            blnUsePre = (Convert.ToInt32(GetRegistryValue("FileNamePrefix")) = 1)
            strPre = IIf(blnUsePre, Convert.ToString(GetRegistryValue("Prefix")) & "_", "")
        Else
            strPre = strPrefix & "_"
        End If

        ' An empty prefix has only produced the underscore, which is removed so the name does not
        ' start with "_".
        If strPre = "_" Then strPre = ""
        ' Placeholders stand in for a missing title or serial, but appear only when their registry
        ' flags are on.
        If String.IsNullOrEmpty(strAssayClassName) Then strAssayClassName = "ASSAYCLASS"

        strAssay = IIf(Convert.ToInt32(GetRegistryValue("FileNameAssayClassName")) = 1, strAssayClassName & "_", "")
        If String.IsNullOrEmpty(strSerialNumber) Then strSerialNumber = "SRNUM"

        strSrNo = IIf(Convert.ToInt32(GetRegistryValue("FileNameSerialNo")) = 1, strSerialNumber & "_", "")
        strDate = IIf(Convert.ToInt32(GetRegistryValue("FileNameDate")) = 1, VB6.Format(Now(), "yyyy-mm-dd") & "_", "")
        ' The time part is hour-minute-second and, unlike the other parts, has no trailing
        ' underscore.
        strTime = IIf(Convert.ToInt32(GetRegistryValue("FileNameTime")) = 1, VB6.Format(Now(), "Hh-Nn-Ss"), "")

        ' The counter is appended only when the time is not part of the name; time-stamped names
        ' are returned without any check for an existing file.
        If String.IsNullOrEmpty(strTime) Then
            Return AppendCounterPostfix(strDirPath, String.Format("{0}{1}{2}{3}{4}", strPre, strAssay, strSrNo, strDate, strTime))
        Else
            Return String.Format("{0}{1}{2}{3}{4}", strPre, strAssay, strSrNo, strDate, strTime)
        End If

    End Function

    ''' <summary>
    ''' Tries counters 001, 002, ... and returns the first whose ".xad" file is not yet in the
    ''' folder. If "X001.xad" and "X002.xad" exist, the result is "X003".
    ''' </summary>
    Private Shared Function AppendCounterPostfix(ByRef strDirPath As String, ByRef strOriginalFilename As String) As String

        Dim counter As Integer

        ' Without a folder there is nothing to check, so counter 001 is used.
        If String.IsNullOrEmpty(strDirPath) Then
            Return String.Format("{0}001", strOriginalFilename)
        End If

        ' allow up to 1,000 files to be written to disk
        For counter = 1 To COUNTER_UPPER_LIMIT
            Dim filename As String = String.Format("{0}{1}.{2}", strOriginalFilename, VB6.Format(counter, "000"), "xad")
            If Not System.IO.File.Exists(System.IO.Path.Combine(strDirPath, filename)) Then
                Exit For
            End If
        Next counter

        ' When the loop ran through with every name taken and the counter ended at 1001, it is set
        ' to 0, so the name ends in "000".
        If counter = 1001 Then counter = 0

        Return strOriginalFilename & VB6.Format(counter, "000")

    End Function

    ''' <summary>
    ''' Reads the comma-separated class names from the fixed value of the schema's AssayClassNames
    ''' attribute and picks the entry at the assay header's class index; an index past the list's
    ''' end throws.
    ''' </summary>
    Private Shared Function ClassName(ByVal dc As IAgtVespucciDC) As String

        Dim classdef As ISchemaAttribute
        Dim strArr As String()
        Dim pSchema As ISchema = dc.Schema()
        Dim classElement As ISchemaElement = pSchema.elements.itemByName("Class")
        Dim elementTypeClass As ISchemaType = classElement.type
        Dim complexTypeClass As ISchemaComplexType = elementTypeClass

        classdef = complexTypeClass.attributes.itemByName("AssayClassNames")

        strArr = Split(classdef.fixedValue, ",", , CompareMethod.Text)

        Return strArr(dc.Chipset.Chips.First.AssayHeader.Class)

    End Function

    ''' <summary>
    ''' Picks the subclass name from the schema's SubClass enumeration by the assay header's
    ''' subclass index.
    ''' </summary>
    Public Shared Function SubClassName(ByVal dc As IAgtVespucciDC) As String

        Dim pSchema As ISchema = dc.Schema()
        Dim pElement As ISchemaElement = pSchema.elements.itemByName("SubClass")
        Dim classnames As ISchemaStringCollection
        classnames = pElement.type.enumeration
        Return classnames.item(dc.Chipset.Chips.First.AssayHeader.SubClass)

    End Function

    ''' <summary>
    ''' Picks the type name from the schema's AssayTypeNames attribute list, indexed by the chipset
    ''' type.
    ''' </summary>
    Private Shared Function AssayTypeName(ByVal dc As IAgtVespucciDC) As String
        Dim typedef As ISchemaAttribute
        Dim strArr As String()
        Dim pSchema As ISchema = dc.Schema()
        Dim classElement As ISchemaElement = pSchema.elements.itemByName("Type")
        Dim elementTypeClass As ISchemaType = classElement.type
        Dim complexTypeClass As ISchemaComplexType = elementTypeClass

        typedef = complexTypeClass.attributes.itemByName("AssayTypeNames")
        strArr = Split(typedef.fixedValue, ",", , CompareMethod.Text)
        Return strArr(dc.Chipset.Type)

    End Function

    ''' <summary>
    ''' Demo assays are judged only by the connection handle; non-demo assays also check the
    ''' instrument's options against what the assay requires.
    ''' </summary>
    Public Function IsInstrumentCompatibleWithAssay(ByVal ifcChipset As IChipset, ByVal hconn As Integer) As Boolean

        If ifcChipset.Chips.First.AssayHeader.DemoMode() Then
            Return CheckIfInstrumentIsValidForDemoAssay(ifcChipset, hconn)
        End If

        Return CheckIfInstrumentIsCompatibleWithAssay(ifcChipset, hconn)

    End Function

    ''' <summary>
    ''' Called only for demo assays, so in practice only the first branch can return True, and only
    ''' for a handle of zero or below.
    ''' </summary>
    Private Shared Function CheckIfInstrumentIsValidForDemoAssay(ByVal ifcChipset As IChipset, ByVal hconn As Integer) As Boolean
        Dim result As Boolean
        Dim demoMode As Boolean = ifcChipset.Chips.First.AssayHeader.DemoMode()

        If hconn <= 0 And demoMode Then
            result = True ' Demo port and demo assay
        ElseIf hconn <= 0 And Not demoMode Then
            result = False ' Demo port and real assay not valid
        ElseIf hconn > 0 And demoMode Then
            result = False ' Real port and demo Assay not valid
        ElseIf hconn > 0 And Not demoMode Then
            result = True ' Real port and real Assay - could be valid
        End If

        Return result
    End Function

    ''' <summary>
    ''' Handle 0 is never compatible and a negative handle always is; only a positive handle has its
    ''' instrument options read.
    ''' </summary>
    Private Function CheckIfInstrumentIsCompatibleWithAssay(ByVal ifcChipset As IChipset, ByVal hconn As Integer) As Boolean
        Dim pInstOpt As IInstrumentOptions
        Dim blnTempB As Boolean

        If hconn = 0 Then
            Return False
        ElseIf hconn < 0 Then
            Return True
        End If

        pInstOpt = m_DAQ.GetInstrumentOptions(hconn)

        ' Get discipline specific instrument options off Assay
        Dim ReqInstOpt As IAssayHeader_RequiredInstrumentOptions = ifcChipset.Chips.First.AssayHeader.RequiredInstrumentOptions
        ' The only option compared: an assay that requires the high-temperature heater plate fails
        ' on an instrument without one, and assays that don't require it pass.
        blnTempB = ReqInstOpt.HighTemperatureHeaterPlate()
        If blnTempB And Not pInstOpt.HighTemperatureHeaterPlate Then
            Return False
        End If

        Return True

    End Function

    ''' <summary>
    ''' A licensed software module plus the module for the assay's type (cell for TYPE_CA, molecular
    ''' for TYPE_MO) gives True. Otherwise True comes only from the run-without-license permission,
    ''' and the function ends with its default value, False.
    ''' </summary>
    Public Function IsValidLicenseForRun(ByVal ifcChipset As IChipset) As Boolean

        Dim eAssayType As TypeConstants

        eAssayType = ifcChipset.Type

        If UpgradeSupport.AgtLicenseAccessCProductId_definst.IsSoftwareModuleLicensed() Then
            If eAssayType = TypeConstants.TYPE_CA Then
                If UpgradeSupport.AgtLicenseAccessCProductId_definst.IsCellModuleLicensed() Then
                    Return True
                End If
            ElseIf eAssayType = TypeConstants.TYPE_MO Then
                If UpgradeSupport.AgtLicenseAccessCProductId_definst.IsMolecularModuleLicensed() Then
                    Return True
                End If
            End If
        End If

        If m_clsInstrFeat.CanUserRunWithOutLicense Then
            Return True
        End If
    End Function

    ''' <summary>
    ''' The serial comparison ignores case; the first instrument in the method's list whose serial
    ''' matches gives True, and without a match only the run-on-any-instrument permission allows the
    ''' run.
    ''' </summary>
    Public Function IsInstValidForRun(ByVal ifcChipset As IChipset, ByVal sn As String)

        Dim ifcInst As IInstrument

        For Each ifcInst In ifcChipset.Method.Instruments()
            If StrComp(ifcInst.SerialNumber, sn, CompareMethod.Text) = 0 Then
                Return True
            End If
        Next

        If m_clsInstrFeat.CanUserRunOnAnyInstrument Then
            Return True
        End If

        Return False

    End Function

    ''' <summary>
    ''' TYPE_CA gives root\Data\&lt;type name&gt;\&lt;subclass&gt;, TYPE_MO gives
    ''' root\Data\&lt;class name&gt;\&lt;subclass&gt;, and any other type gives
    ''' root\Data\&lt;subclass&gt;.
    ''' </summary>
    Public Shared Function GetDataDirInSecureMode(ByVal dc As IAgtVespucciDC, ByVal strRootDir As String)

        Dim strDir As String

        If dc.Chipset.Type = TypeConstants.TYPE_CA Then
            strDir = System.IO.Path.Combine(System.IO.Path.Combine(strRootDir, "Data"), AssayTypeName(dc))
        Else
            strDir = System.IO.Path.Combine(strRootDir, "Data")
        End If

        If dc.Chipset.Type = TypeConstants.TYPE_MO Then
            strDir = System.IO.Path.Combine(strDir, ClassName(dc))
        End If

        strDir = System.IO.Path.Combine(strDir, SubClassName(dc))

        Return strDir

    End Function

#End Region

#Region "Registry Methods"

    ''' <summary>
    ''' The value comes back through GetValue's ByRef argument as an Object; callers convert it. If
    ''' it is left Nothing, Convert.ToInt32 gives 0 and Convert.ToString gives an empty string, so
    ''' any flag not stored counts as off.
    ''' </summary>
    Public Function GetRegistryValue(ByVal key As String)

        Dim objValue As Object = Nothing

        m_clsRegAccess.GetValue(key, objValue)
        Return objValue

    End Function

#End Region

End Class
