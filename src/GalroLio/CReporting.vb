' Acts as the callback object that feeds a verification report. It collects pass/fail states and
' test counts from a tree of result nodes and a diagnostic data container, then answers the report
' engine's requests for values, tables, images and progress. Init must run first, because it
' stores the container, the tree and the framework interfaces and fills the property bag that
' later callbacks read. Table requests enter through GetTables and go to builders, each of which
' fills a CReportTableData with a column layout, row strings and status pictures. Image requests
' go through GetImages to GetImageForPrint, which renders signal graphs through a temporary file,
' and ReportStart and ReportEnd bracket a print run by locking and unlocking the UI.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Runtime.InteropServices
Imports Interop.msxml4
Imports Interop.LtXmlComLib4
Imports Interop.AgtUIFramework
Imports Interop.AgtLogObject
Imports Interop.AgtReportManager
Imports Interop.SystemDataAccess
Imports VB = Microsoft.VisualBasic
Imports Interop.AgtDiagDCCont
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.CompilerServices

Friend Class CReporting
    Implements IAgtReporterCallBack
    Implements IDisposable
    ''' <summary>
    ''' Only Init sets the interface fields and the file info field, and the callbacks dereference
    ''' them, so no callback that uses them may run before Init.
    ''' </summary>
    Private mifcTallalorUIContainer As IAgtUIContainer
    Private mifcTallalorAppContext As IAgtAppContext
    Private mifcTallalorUIFWInteraction As IAgtUIFWInteraction
    Private mifcTallalorLogObject As IEventLog
    Private mCValidFileInfo As CValidFileInfo
    Private m_tvNodes As DevExpress.XtraTreeList.TreeList
    ''' <summary>
    ''' True between a ReportStart that locked the UI and the matching ReportEnd. It keeps ReportEnd
    ''' from unlocking or logging a print whose start did not complete.
    ''' </summary>
    Private mbReportStarted As Boolean
    ''' <summary>
    ''' Name/value store that Init writes and GetValidationSummaryTable reads back. The report
    ''' engine also receives this same object through ReadProperties, so the names written in Init
    ''' are the names callers can read.
    ''' </summary>
    Private mobjProperties As VBRUN.PropertyBag
    ''' <summary>
    ''' Background and desk colour applied to every rendered signal graph in GetSignalImage.
    ''' </summary>
    Private reportImageBackColor As Color = Color.White

    ''' <summary>
    ''' Read from the application registry in Init and inserted into the descriptions of the summary
    ''' table.
    ''' </summary>
    Private m_strDefaultInstrumentName As String
    ''' <summary>
    ''' Only the dialog's image lists are used here: they supply the status pictures and the status
    ''' key text for the tables.
    ''' </summary>
    Private frmDialog As frmDialog

    Public Sub New()
      MyBase.New()

      ' Creating the dialog in the constructor makes its image lists available to every table
      ' builder before the first report request.
      frmDialog = New frmDialog()

    End Sub

    ''' <summary>
    ''' Stores the collaborators and precomputes every value that the summary table and the report
    ''' engine read, in three passes: node states for each qualification section, the overall status
    ''' text, and per-section counts of tests that have results. Node keys follow a path under
    ''' Root/FileID. With FileID 7, IQSW is Root/7/0/0/0, IQHW is Root/7/0/1/0, OQSW is Root/7/1/0/0
    ''' and OQHW is Root/7/1/1/0. A section whose node is absent stays Nothing, and its state comes
    ''' from GetNodeState(Nothing).
    ''' </summary>
    Public Overloads Sub Init(ByVal clsValidFileInfo As CValidFileInfo, _
                              ByVal tvNodes As DevExpress.XtraTreeList.TreeList, _
                              ByVal ifcTallalorUIContainer As IAgtUIContainer, _
                              ByVal ifcTallalorApContext As IAgtAppContext, _
                              ByVal ifcTallalorUIFWInteraction As IAgtUIFWInteraction)
        Dim intIQSW As Integer
        Dim intIQHW As Integer
        Dim intOQSW As Integer
        Dim intOQSWOther As Integer
        Dim intOQSWDNA As Integer
        Dim intOQSWRNA As Integer
        Dim intOQSWProtein As Integer
        Dim intOQSWOtherMolecules As Integer
        Dim intOQSWCells As Integer
        Dim intOQHW As Integer
        Dim intOQSWMdx As Integer
        Dim mobjIQSW As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjIQHW As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_Other As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_ACE_DNA As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_ACE_RNA As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_Cells As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_Mdx As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_Protein As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQSW_Other_Molecules As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim mobjOQHW As DevExpress.XtraTreeList.Nodes.TreeListNode
        Dim strKey As String

        Dim ifcTest As ITest

        mCValidFileInfo = clsValidFileInfo
        m_tvNodes = tvNodes
        mifcTallalorUIContainer = ifcTallalorUIContainer
        mifcTallalorAppContext = ifcTallalorApContext
        mifcTallalorUIFWInteraction = ifcTallalorUIFWInteraction

        ' ReportEnd writes its print entry through the log object taken here from the application
        ' context.
        mifcTallalorLogObject = mifcTallalorAppContext.Log

        m_strDefaultInstrumentName = GetDefaultInstrumentNameFromRegistry(mifcTallalorAppContext.Registry)

        mobjProperties = New VBRUN.PropertyBag

        ' The product entries come before any result, so they are present even when the tally loop
        ' below leaves Init early.
        Call mobjProperties.WriteProperty("ProductInfo", mifcTallalorAppContext.AppName)
        Call mobjProperties.WriteProperty("ProductVersion", ifcTallalorApContext.AppVersion)
        Call mobjProperties.WriteProperty("CopyrightInfo", mifcTallalorAppContext.CopyrightInfo)

        ' Every section whose node is not found below must reach GetNodeState as Nothing, so all
        ' node locals start cleared.
        mobjIQHW = Nothing
        mobjIQSW = Nothing

        mobjOQHW = Nothing
        mobjOQSW_Other = Nothing
        mobjOQSW_ACE_DNA = Nothing
        mobjOQSW_ACE_RNA = Nothing
        mobjOQSW_Protein = Nothing
        mobjOQSW_Other_Molecules = Nothing
        mobjOQSW_Cells = Nothing
        mobjOQSW_Mdx = Nothing
        mobjOQSW = Nothing

        ' Base key of this file's subtree. The integer parts appended below turn into text, so
        ' strKey & "/" & 0 & "/" & 1 & "/" & CStr(0) gives Root/<FileID>/0/1/0.
        strKey = "Root/" & clsValidFileInfo.FileID

        ' The overall result comes from the file's root node. When that node is missing, the state
        ' is whatever GetNodeState returns for Nothing.
        If NodeExists(m_tvNodes, strKey) Then
            Call mobjProperties.WriteProperty("Overall_Validation_Result", GetNodeState(FindNode(m_tvNodes, strKey)))
        Else
            Call mobjProperties.WriteProperty("Overall_Validation_Result", GetNodeState(Nothing))
        End If

        ' NodeExists is checked before FindNode, so a missing node leaves the local at Nothing
        ' instead of assigning a lookup result.
        If NodeExists(m_tvNodes, strKey & "/" & 0 & "/" & 0 & "/" & CStr(0)) Then mobjIQSW = FindNode(m_tvNodes, strKey & "/" & 0 & "/" & 0 & "/" & CStr(0))
        Call mobjProperties.WriteProperty("Overall_IQSW_result", GetNodeState(mobjIQSW))

        If NodeExists(m_tvNodes, strKey & "/" & 0 & "/" & 1 & "/" & CStr(0)) Then mobjIQHW = FindNode(m_tvNodes, strKey & "/" & 0 & "/" & 1 & "/" & CStr(0))
        Call mobjProperties.WriteProperty("Overall_IQHW_result", GetNodeState(mobjIQHW))

        ' The OQSW sub-sections are searched only when the OQSW node exists, because their keys
        ' are built from that node's key through GetKey. Otherwise all of them stay Nothing.
        If NodeExists(m_tvNodes, strKey & "/" & 1 & "/" & 0 & "/" & CStr(0)) Then
            mobjOQSW = FindNode(m_tvNodes, strKey & "/" & 1 & "/" & 0 & "/" & CStr(0))

            ' Tests of undefined assay class are looked up under the OQSW node by their test ID.
            ' When several such tests have nodes, the last one in collection order decides the
            ' Other result.
            For Each ifcTest In mCValidFileInfo.DiagDC.TestSet.Tests
                If ifcTest.Qualification = QualificationType_Constants.ctQualOQSW And ifcTest.AssayClass = AssayClassType_Constants.atUndefined Then
                    If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & ifcTest.ID) Then mobjOQSW_Other = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & ifcTest.ID)
                End If
            Next

            ' Assay sub-sections use fixed two-digit child keys: 00 DNA, 01 RNA, 02 protein, 03
            ' other molecules, 04 cells, 05 Mdx. These match the property names written below.
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "00") Then mobjOQSW_ACE_DNA = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "00")
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "01") Then mobjOQSW_ACE_RNA = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "01")
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "02") Then mobjOQSW_Protein = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "02")
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "03") Then mobjOQSW_Other_Molecules = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "03")
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "04") Then mobjOQSW_Cells = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "04")
            If NodeExists(m_tvNodes, GetKey(mobjOQSW) & "/" & "05") Then mobjOQSW_Mdx = FindNode(m_tvNodes, GetKey(mobjOQSW) & "/" & "05")


        End If

        ' Each Overall_OQSW_* name is written whether or not the OQSW node was found, so the set
        ' of state names does not depend on the tree's shape.
        Call mobjProperties.WriteProperty("Overall_OQSW_result", GetNodeState(mobjOQSW))
        Call mobjProperties.WriteProperty("Overall_OQSW_Other_result", GetNodeState(mobjOQSW_Other))
        Call mobjProperties.WriteProperty("Overall_OQSW_ACE_DNA_result", GetNodeState(mobjOQSW_ACE_DNA))
        Call mobjProperties.WriteProperty("Overall_OQSW_ACE_RNA_result", GetNodeState(mobjOQSW_ACE_RNA))
        Call mobjProperties.WriteProperty("Overall_OQSW_Protein_result", GetNodeState(mobjOQSW_Protein))
        Call mobjProperties.WriteProperty("Overall_OQSW_Other_Molecules_result", GetNodeState(mobjOQSW_Other_Molecules))
        Call mobjProperties.WriteProperty("Overall_OQSW_Cells_result", GetNodeState(mobjOQSW_Cells))
        Call mobjProperties.WriteProperty("Overall_OQSW_Mdx_result", GetNodeState(mobjOQSW_Mdx))

        ' OQHW is looked up directly from the file key, independent of the OQSW branch above.
        If NodeExists(m_tvNodes, strKey & "/" & 1 & "/" & 1 & "/" & CStr(0)) Then mobjOQHW = FindNode(m_tvNodes, strKey & "/" & 1 & "/" & 1 & "/" & CStr(0))
        Call mobjProperties.WriteProperty("Overall_OQHW_result", GetNodeState(mobjOQHW))

        ' A read-only container is reported as a finished verification, and a writable one as
        ' still active.
        If mCValidFileInfo.DiagDC.IsReadOnly Then
            Call mobjProperties.WriteProperty("Overall_Validation_Status", "Verification Completed")
        Else
            Call mobjProperties.WriteProperty("Overall_Validation_Status", "Active Verification")
        End If

        ' The counters start at zero on every call. intOQSWMdx relies on the zero default of a
        ' newly declared Integer local.
        intIQSW = 0
        intIQHW = 0
        intOQSW = 0
        intOQSWOther = 0
        intOQSWDNA = 0
        intOQSWRNA = 0
        intOQSWProtein = 0
        intOQSWOtherMolecules = 0
        intOQSWCells = 0
        intOQHW = 0

        ' Each test with at least one result is counted once under its qualification and, for
        ' OQSW, once more under its assay class. For example, two OQSW DNA tests and one OQSW RNA
        ' test give Total_OQSW_tests 3, Total_OQSW_ACE_DNA_tests 2 and Total_OQSW_ACE_RNA_tests 1.
        For Each ifcTest In mCValidFileInfo.DiagDC.TestSet.Tests
            'only count tests which has been run before
            'Note: in the future, there will be a better way to only count qualification tests, not TallalorMeas tests etc; 
            'currently, We suppose no TallalorMeas test results will be saved into qual file so we use this way to filter out TallalorMeas tests.
            If ifcTest.Results.Count > 0 Then
                Select Case ifcTest.Qualification

                    Case QualificationType_Constants.ctQualIQSW
                        intIQSW = intIQSW + 1
                    Case QualificationType_Constants.ctQualIQHW
                        intIQHW = intIQHW + 1
                    Case QualificationType_Constants.ctQualOQSW
                        intOQSW = intOQSW + 1
                        ' An OQSW test whose assay class matches none of these cases still counts
                        ' in the OQSW total but in no sub-total, so the sub-totals can add up to
                        ' less than the total.
                        Select Case ifcTest.AssayClass
                            Case AssayClassType_Constants.atMdx
                                intOQSWMdx = intOQSWMdx + 1
                            Case AssayClassType_Constants.atDNA
                                intOQSWDNA = intOQSWDNA + 1
                            Case AssayClassType_Constants.atRNA
                                intOQSWRNA = intOQSWRNA + 1
                            Case AssayClassType_Constants.atProtein
                                intOQSWProtein = intOQSWProtein + 1
                            Case AssayClassType_Constants.atOther
                                intOQSWOtherMolecules = intOQSWOtherMolecules + 1
                            Case AssayClassType_Constants.atLabelChip
                                intOQSWCells = intOQSWCells + 1
                            Case AssayClassType_Constants.atUndefined
                                intOQSWOther = intOQSWOther + 1
                        End Select
                    Case QualificationType_Constants.ctQualOQHW
                        intOQHW = intOQHW + 1
                    ' An unknown qualification ends Init at once, after the states were written
                    ' but before any Total_* property is written for that file.
                    Case Else
                        Codesite.TraceError("Invalid Qualification type")
                        Exit Sub
                End Select
            End If
        Next

        ' Totals are written only after the whole pass over the tests finished without meeting an
        ' unknown qualification.
        Call mobjProperties.WriteProperty("Total_IQSW_tests", intIQSW)
        Call mobjProperties.WriteProperty("Total_IQHW_tests", intIQHW)
        Call mobjProperties.WriteProperty("Total_OQSW_tests", intOQSW)
        Call mobjProperties.WriteProperty("Total_OQSW_Other_tests", intOQSWOther)
        Call mobjProperties.WriteProperty("Total_OQSW_ACE_DNA_tests", intOQSWDNA)
        Call mobjProperties.WriteProperty("Total_OQSW_ACE_RNA_tests", intOQSWRNA)
        Call mobjProperties.WriteProperty("Total_OQSW_Protein_tests", intOQSWProtein)
        Call mobjProperties.WriteProperty("Total_OQSW_Other_Molecules_tests", intOQSWOtherMolecules)
        Call mobjProperties.WriteProperty("Total_OQSW_Cells_tests", intOQSWCells)
        Call mobjProperties.WriteProperty("Total_OQHW_tests", intOQHW)
        Call mobjProperties.WriteProperty("Total_OQSW_Mdx_tests", intOQSWMdx)


    End Sub

    ''' <summary>A verification report has no chip tests.</summary>
    Private Function GetTests(ByRef objVarTestArray As Array) As Integer Implements IAgtReporterCallBack.GetTests
        Return -1
    End Function

    ''' <summary>
    ''' Hands the report engine the data container from the file info that Init stored.
    ''' </summary>
    Private Function GetDiagDC() As Object Implements IAgtReporterCallBack.GetDC
        Return mCValidFileInfo.DiagDC
    End Function

    Private Sub LogEvent(ByVal strDescription As String, Optional ByVal intLogType As Short = 0) Implements IAgtReporterCallBack.LogEvent
    End Sub

    ''' <summary>
    ''' Returns the bag built in Init rather than a new one, so the engine reads exactly the states
    ''' and totals written there.
    ''' </summary>
    Private ReadOnly Property ITallalorReporterCallBack_ReadProperties() As VBRUN.PropertyBag Implements IAgtReporterCallBack.ReadProperties
        Get
            ITallalorReporterCallBack_ReadProperties = mobjProperties
        End Get
    End Property

    ''' <summary>
    ''' Locks the host UI for export/print by raising the framework's lock event with an empty
    ''' argument array, then marks a report as running. If the update throws, the error is shown,
    ''' the flag stays False, and the later ReportEnd does nothing.
    ''' </summary>
    Private Sub ReportStart() Implements IAgtReporterCallBack.ReportStart
        Const ProcName As String = "OnReportStarted"

        Try
            mifcTallalorAppContext.Update(0, AgtVespucciEventTypes.eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT, Array.CreateInstance(GetType(Object), 0))

            mbReportStarted = True

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Undoes ReportStart: it unlocks the UI, clears the flag and writes an information entry that
    ''' names the printed file. Because of the flag check, a second ReportEnd, or one without a
    ''' successful start, changes nothing.
    ''' </summary>
    Private Sub ReportEnd() Implements IAgtReporterCallBack.ReportEnd

        Const ProcName As String = "OnReportEnded"
        Dim strDescription As String

        Try
            If Not mbReportStarted Then Exit Sub

            ' The unlock event mirrors the lock raised in ReportStart, also with an empty argument
            ' array.
            mifcTallalorAppContext.Update(0, AgtVespucciEventTypes.eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT, Array.CreateInstance(GetType(Object), 0))

            mbReportStarted = False

            'Log a readable string to Service Log
            strDescription = "Verification file " & mCValidFileInfo.FileName & " printed."
            ' The log entry is written after the unlock, so a logging failure still leaves the UI
            ' unlocked; the exception then goes to ShowError.
            mifcTallalorLogObject.AddLogItem(strDescription, , , "Verification Context", EventType.EventType_Information, _
                Source.CliFramework, Category.eLogVerification, SubCategory.None)

        Catch ex As Exception
            ShowError(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Answers image requests. The caller's array is copied element by element into an Object
    ''' array, which is stored as element 1 of a one-based wrapper, and the first element of that
    ''' stored array is passed to GetImageForPrint. Only eCustomImage1 is handled. Other types trace
    ''' an error and return False, as does any exception.
    ''' </summary>
    Private Function GetImages(ByVal eImageType As enumUIComponentImageType, _
                       ByRef objVarImageArray As Array, _
                       ByVal blnAsInGridMode As Boolean) As Boolean Implements IAgtReporterCallBack.GetImages
        Dim objVariantImageArray As Array
        Dim objOldVariantImageArray() As Object
        Dim i As Integer

        Try
            ' A one-based array of length 1 has a single slot, index 1, which the code below fills
            ' and reads.
            objVariantImageArray = CreateOneBasedArray(GetType(Object), 1)

            'So we will only support image retrieval for one image, but the type will be array of images
            ReDim objOldVariantImageArray(UBound(objVarImageArray))
            ' The copy loop runs from 0, so it assumes the incoming array is zero-based.
            For i = 0 To UBound(objVarImageArray)
                objOldVariantImageArray(i) = objVarImageArray(i)
            Next

            objVariantImageArray(1) = VB6.CopyArray(objOldVariantImageArray)

            ' determine which component triggered this event; we may want to pull in infrastructure and/or component-specific data.
            Select Case eImageType
                Case enumUIComponentImageType.eCustomImage1
                    Me.GetImageForPrint(objVariantImageArray(1)(0))
                Case Else
                    Codesite.TraceError("Invalid image type in GetImages()")
                    Return False
            End Select

            Return True

        Catch ex As Exception
            ShowError(ex)
            Return False
        End Try

    End Function

    Private Function ITallalorReporterCallBack_GetSamplesRun(ByRef bSamplesRun As Array) As Short Implements IAgtReporterCallBack.GetSamplesRun
        'No report TED exist will call this method
    End Function

    ''' <summary>
    ''' Answers table requests by type. The summary table is filled directly from
    ''' objVarTableArray(0)(0). The five per-test detail types pass the first element of the wrapped
    ''' copy to GetTableForPrint. The validation log table appends the data container to the copied
    ''' arguments and passes the work to the named UI component. Unknown types and exceptions return
    ''' False.
    ''' </summary>
    Private Function GetTables(ByVal eTableType As enumUIComponentTableType, _
                       ByRef objVarTableArray As Array, _
                       Optional ByRef bExcludeMarker As Boolean = False) As Boolean Implements IAgtReporterCallBack.GetTables

        'Note no Array parameter directly supported in this delegate.  So this structure is a means
        ' of passing these while still passing a single entry point in the infrastructure.

        Try

            ' One-based argument holding the get-table-for-print event code, which is passed first
            ' when the log component is invoked.
            Dim iSummaryInfoTable As Array = CreateOneBasedArray(GetType(Integer), 1)
            Dim objVariantTableArray As Array = CreateOneBasedArray(GetType(Object), 1)
            Dim objOldVariantTableArray() As Object
            Dim i As Integer

            iSummaryInfoTable(1) = AgtVespucciEventTypes.eUIFW_EVENT_GET_TABLE_FOR_PRINT
            ReDim objOldVariantTableArray(UBound(objVarTableArray))

            For i = 0 To UBound(objVarTableArray)
                objOldVariantTableArray(i) = objVarTableArray(i)
            Next

            objVariantTableArray(1) = VB6.CopyArray(objOldVariantTableArray)

            ' determine which component triggered this event; we may want to pull in report-component-specific data.
            Select Case eTableType
                Case enumUIComponentTableType.eValidationResultSummaryTable
                    GetValidationSummaryTable(objVarTableArray(0)(0), m_strDefaultInstrumentName)
                Case enumUIComponentTableType.eTestGeneralTable, enumUIComponentTableType.eTestDetailSpecTable, _
                            enumUIComponentTableType.eTestDetailLimitsTable, enumUIComponentTableType.eTestDetailRequirementsTable, _
                            enumUIComponentTableType.eTestDetailExecutionTable, enumUIComponentTableType.eTestDetailExecutionDetailTable
                    Me.GetTableForPrint(objVariantTableArray(1)(0))
                Case enumUIComponentTableType.eValidationLogTable
                    ' Growing the copy by one slot puts the container after the caller's own
                    ' entries; with two incoming entries it lands at index 2.
                    ReDim Preserve objOldVariantTableArray(UBound(objOldVariantTableArray) + 1)
                    objOldVariantTableArray(UBound(objOldVariantTableArray)) = mCValidFileInfo.DiagDC
                    objVariantTableArray(1) = VB6.CopyArray(objOldVariantTableArray)
                    ' The log table is produced by the invoked component, which receives the event
                    ' code and the argument array that now ends with the container.
                    mifcTallalorUIContainer.InvokeUIComp("AgtUICompValidResults.AgtUICompValidLog", iSummaryInfoTable, objVariantTableArray)
                Case Else
                    Codesite.TraceError("Invalid table type in GetTables()")
                    Return False
            End Select

            Return True

        Catch ex As Exception
            ShowError(ex)

            Return False
        End Try

    End Function

    ''' <summary>
    ''' Returns the raw value for any type other than Double or Single. A Nothing from the data
    ''' access layer, including one caused by a failed lookup, is passed through unchanged.
    ''' </summary>
    Private Function GetValue(ByVal strAccessString As String) As Object Implements IAgtReporterCallBack.GetValue
        'This function will be called with a command in AccessString like VALUE. The AccessString will be like value[*HRULE]
        ' This function will get the data from the data model and change the format to "0.00" or use "-" respectively.
        'The "-" is for the HRULE command.
        Try
            Dim varTemp As Object

            varTemp = GetValueUsingAccessString(mCValidFileInfo.DiagDC, strAccessString)
            ' Format the value and return the results.
            If (VB.VarType(varTemp) = VariantType.Double) Or (VB.VarType(varTemp) = VariantType.Single) Then
                ' The check is made at Single precision, so any Double that rounds to -1 as a
                ' Single also shows as "-". For example, 3.14159 becomes "3.14" and -1.0 becomes
                ' "-".
                If CSng(varTemp) = -1.0 Then
                    varTemp = "-"
                Else
                    varTemp = VB6.Format(varTemp, "0.00")
                End If
            End If
            GetValue = varTemp

        Catch ex As Exception
            ShowError(ex)
            GetValue = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Mirrors report progress on the host status bar and progress bar. When Value reaches Max both
    ''' are reset, so a run ending at 7 of 7 clears the text and puts the bar back to 0.
    ''' </summary>
    Private Sub ProgressTask(ByVal Value As Integer, ByVal Max As Integer) Implements IAgtReporterCallBack.ProgressTask
        Try
            With mifcTallalorUIFWInteraction
                .StatusBar.Text = "Printing Report..."
                .ProgressBar.Max = Max
                .ProgressBar.Value = Value
                If Value = Max Then
                    .ProgressBar.Value = 0
                    .StatusBar.Text = ""
                End If
            End With
            ' DoEvents lets the host repaint the bar while the report engine still holds control.
            System.Windows.Forms.Application.DoEvents()

        Catch ex As Exception
            ShowError(ex)
        End Try

    End Sub

    Private Shared Function GetValueUsingAccessString(ByVal dc As AgtVespucciDiagDC, _
                               ByVal strAccessString As String) As Object

        ' this method is called to return data directly from the data model by
        ' accessing a property on a specific object.

        Try
            ' A failing lookup is shown to the user and becomes Nothing rather than an exception
            ' for the caller.
            GetValueUsingAccessString = dc.AgtDataAccess.Get(strAccessString)
        Catch ex As Exception
            ShowError(ex)
            Return Nothing
        End Try

    End Function

    ''' <summary>
    ''' Builds the four-row summary from the states stored by Init: installation and operational
    ''' qualification, each for software and for hardware. Each row has four cells joined by
    ''' CELLSEPERATOR: name, description, picture index and status text. Pictures are every image of
    ''' the test-status list, converted in list order, so a picture index equals an image-list
    ''' index.
    ''' </summary>
    Private Sub GetValidationSummaryTable(ByVal objValidationSummaryTable As CReportTableData, ByRef strDefaultInstrumentName As String)

        ' Populate the table with tabular data, as per the Engineering Spec.

        Dim arrTableColumnNames(3) As String
        Dim arrTableColumnProperties(3) As Short
        Dim arrTableColumnWidth(3) As Double
        Dim arrTableColumnAlignments(3) As String

        arrTableColumnNames(0) = "Verification Section Name"
        arrTableColumnNames(1) = "Verification Section Description"
        arrTableColumnNames(2) = ""
        arrTableColumnNames(3) = "Status"
        arrTableColumnProperties(0) = 0
        arrTableColumnProperties(1) = 0
        ' Column 2 is the only column flagged 1. It has an empty header and holds the picture
        ' index of each row.
        arrTableColumnProperties(2) = 1
        arrTableColumnProperties(3) = 0
        arrTableColumnWidth(0) = 2
        arrTableColumnWidth(1) = 3
        arrTableColumnWidth(2) = 1
        arrTableColumnWidth(3) = 2
        arrTableColumnAlignments(0) = "General"
        arrTableColumnAlignments(1) = "General"
        arrTableColumnAlignments(2) = "General"
        arrTableColumnAlignments(3) = "General"

        ''Populate rows with info related to TestList
        Dim arrPictures() As Object
        Dim arrData(3) As String
        Dim arrCellProperties(3) As Short

        ' arrPictures is sized to the image count, so its indices line up with IndexOfKey results
        ' below.
        With frmDialog
            ReDim arrPictures(.cntlImageListTestStatus.Images.Count - 1)
        End With

        Dim i As Integer
        Dim sHWInfo As String
        Dim sSWInfo As String
        Dim m_Image As Image

        With frmDialog
            For i = 0 To .cntlImageListTestStatus.Images.Count - 1
                m_Image = .cntlImageListTestStatus.Images(i)
                arrPictures(i) = VB6.ImageToIPictureDisp(m_Image)
            Next
        End With

        arrCellProperties(0) = -1
        arrCellProperties(1) = -1
        arrCellProperties(2) = -1
        arrCellProperties(3) = -1

        ' Software rows name the computer; a computer named LAB1 gives PC LAB1.
        sSWInfo = "PC " & mCValidFileInfo.DiagDC.TestSet.ComputerName

        ' Hardware text depends on the instrument serial number. Serial S1 with cartridge C1 gives
        ' (Instrument S1 Cartridge C1 ). An empty serial gives the no-selection text, and the
        ' cartridge is not read.
        sHWInfo = mCValidFileInfo.DiagDC.TestSet.Instrument.SerialNumber
        If sHWInfo <> "" Then
            sHWInfo = "(Instrument " & sHWInfo
            sHWInfo = sHWInfo & " Cartridge " & mCValidFileInfo.DiagDC.TestSet.Instrument.Clamshell.Identifier & " )"
        Else
            sHWInfo = "(No instrument/cartridge selected)"
        End If

        ' The picture cell holds the image-list index whose key equals the stored result text. A
        ' result with no matching key gives IndexOfKey's -1.
        arrData(0) = "Installation Verification Software (" & sSWInfo & ")" & objValidationSummaryTable.CELLSEPERATOR & _
                     "Installation qualification for the Agilent " & _
                     strDefaultInstrumentName & " system software on " & sSWInfo & "." & objValidationSummaryTable.CELLSEPERATOR & _
                     frmDialog.cntlImageListTestStatus.Images.IndexOfKey(CStr(mobjProperties.ReadProperty("Overall_IQSW_result"))) & objValidationSummaryTable.CELLSEPERATOR & _
                     mobjProperties.ReadProperty("Overall_IQSW_result")

        arrData(1) = "Installation Verification Hardware " & sHWInfo & objValidationSummaryTable.CELLSEPERATOR & _
                     "Installation qualification on Agilent " & strDefaultInstrumentName & " hardware " & sHWInfo & "." & objValidationSummaryTable.CELLSEPERATOR & _
                     frmDialog.cntlImageListTestStatus.Images.IndexOfKey(CStr(mobjProperties.ReadProperty("Overall_IQHW_result"))) & objValidationSummaryTable.CELLSEPERATOR & _
                     mobjProperties.ReadProperty("Overall_IQHW_result")

        arrData(2) = "System Verification Software (" & sSWInfo & ")" & objValidationSummaryTable.CELLSEPERATOR & _
                     "Operational qualification for the Agilent " & strDefaultInstrumentName & " system software on " & sSWInfo & "." & objValidationSummaryTable.CELLSEPERATOR & _
                     frmDialog.cntlImageListTestStatus.Images.IndexOfKey(CStr(mobjProperties.ReadProperty("Overall_OQSW_result"))) & objValidationSummaryTable.CELLSEPERATOR & _
                     mobjProperties.ReadProperty("Overall_OQSW_result")

        arrData(3) = "System Verification Hardware " & sHWInfo & objValidationSummaryTable.CELLSEPERATOR & _
                     "Operational qualification on Agilent " & strDefaultInstrumentName & " hardware " & sHWInfo & "." & objValidationSummaryTable.CELLSEPERATOR & _
                     frmDialog.cntlImageListTestStatus.Images.IndexOfKey(CStr(mobjProperties.ReadProperty("Overall_OQHW_result"))) & objValidationSummaryTable.CELLSEPERATOR & _
                     mobjProperties.ReadProperty("Overall_OQHW_result")

        ' Columns, rows and pictures are set in this order on the same table object, as in the
        ' other builders.
        With objValidationSummaryTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)
            .SetPictures(arrPictures)
        End With
    End Sub

    ''' <summary>
    ''' Exports every element of the passed table array in turn. The bounds come from the array
    ''' itself, so both zero-based and one-based arrays are walked fully.
    ''' </summary>
    Private Sub GetTableForPrint(ByRef varReportTableData As Object)
        'takes one line of the GUI table as an example and adds to this line the properties of the BIG table

        Dim i As Integer
        Dim objData As Object

        For i = LBound(varReportTableData) To UBound(varReportTableData)
            objData = varReportTableData(i)
            ExportReportTableData(objData)
        Next

    End Sub

    ''' <summary>
    ''' Fills the Picture of each non-empty image slot with a rendered signal graph. Each slot's Tag
    ''' holds a test ID and an execution number separated by a comma. For example, 12,0 selects
    ''' execution 0 of test 12, and the slot's Width and Height set the rendered size. The loop
    ''' stops at the first test ID not in the test set, and later slots are left untouched.
    ''' </summary>
    Private Sub GetImageForPrint(ByRef varImages As Object)

        Dim iIndex As Integer
        Dim clsTest As ITest
        Dim clsTests As ITests
        Dim iExecutionNo As Integer
        Dim iTestID As Integer
        Dim arrImages() As Object = varImages
        Dim splitExecutionString() As String

        For iIndex = LBound(arrImages) To UBound(arrImages)
            If Not arrImages(iIndex) Is Nothing Then

                splitExecutionString = Split(arrImages(iIndex).Tag, ",")

                ' CInt throws if a Tag part is not numeric, and a Tag without a comma has no
                ' second part to read.
                iTestID = CInt(splitExecutionString(0))
                iExecutionNo = CInt(splitExecutionString(1))
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests

                If clsTests.Exists(CStr(iTestID)) Then
                    clsTest = clsTests.Item(CStr(iTestID))
                    arrImages(iIndex).Picture = VB6.ImageToIPicture(GetSignalImage(clsTest, iExecutionNo, CInt(arrImages(iIndex).Width), CInt(arrImages(iIndex).Height)))
                Else
                    Exit For
                End If

            End If
        Next

    End Sub

    ''' <summary>
    ''' Routes one table to its builder by TableType. Every detail type looks up the test by its ID
    ''' as a string key. An unknown ID traces an error, and a test with no limits, requirements or
    ''' results traces a warning; in either case the table is left as it arrived.
    ''' </summary>
    Private Sub ExportReportTableData(ByRef objTable As CReportTableData)
        Dim clsTest As ITest
        Dim clsTests As ITests
        Dim lngTestID As Integer

        Select Case objTable.TableType
            Case enumUIComponentTableType.eTestGeneralTable
                ' Export the global table contents, considering that no test is currently selected
                ExportAvailableTestTables(objTable)
            Case enumUIComponentTableType.eTestDetailSpecTable
                ' Export the Test specification data for the current test
                lngTestID = objTable.ValidationTestId
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests
                If clsTests.Exists(CStr(lngTestID)) Then
                    clsTest = clsTests.Item(CStr(lngTestID))
                    ExportCurrentTestSpecification(clsTest, objTable)
                Else
                    Codesite.TraceError("Invalid TestID " & lngTestID)
                End If
            Case enumUIComponentTableType.eTestDetailLimitsTable
                ' Export the limits table contents for the current test
                lngTestID = objTable.ValidationTestId
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests
                If clsTests.Exists(CStr(lngTestID)) Then
                    clsTest = clsTests.Item(CStr(lngTestID))
                    ' Skipping tests without limits keeps ExportCurrentTestLimits from building
                    ' zero-length row arrays.
                    If clsTest.Limits.Count = 0 Then
                        Codesite.TraceWarning("Test does not have Limits. Name: " & clsTest.NiceName)
                    Else
                        ExportCurrentTestLimits(clsTest, objTable)
                    End If
                Else
                    Codesite.TraceError("Invalid TestID " & lngTestID)
                End If
            Case enumUIComponentTableType.eTestDetailRequirementsTable
                ' Export the requirement table contents for the current test
                lngTestID = objTable.ValidationTestId
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests
                If clsTests.Exists(CStr(lngTestID)) Then
                    clsTest = clsTests.Item(CStr(lngTestID))
                    If clsTest.Requirements.Count = 0 Then
                        Codesite.TraceWarning("Test does not have Requirements. Name: " & clsTest.NiceName)
                    Else
                        ExportCurrentTestRequirement(clsTest, objTable)
                    End If
                Else
                    Codesite.TraceError("Invalid TestID " & lngTestID)
                End If
            Case enumUIComponentTableType.eTestDetailExecutionTable
                ' Export the execution table contents for the current test
                lngTestID = objTable.ValidationTestId
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests
                If clsTests.Exists(CStr(lngTestID)) Then
                    clsTest = clsTests.Item(CStr(lngTestID))
                    ' Both execution tables require at least one result, because their builders
                    ' read results by position.
                    If clsTest.Results.Count = 0 Then
                        Codesite.TraceWarning("Test does not have Results." & _
                                                "Name: " & clsTest.NiceName)
                    Else
                        ExportCurrentTestExecutionTable(clsTest, objTable)
                    End If
                Else
                    Codesite.TraceError("Invalid TestID " & lngTestID)
                End If
            Case enumUIComponentTableType.eTestDetailExecutionDetailTable
                ' Export the execution detail table contents for the current test execution
                lngTestID = objTable.ValidationTestId
                clsTests = mCValidFileInfo.DiagDC.TestSet.Tests
                If clsTests.Exists(CStr(lngTestID)) Then
                    clsTest = clsTests.Item(CStr(lngTestID))
                    If clsTest.Results.Count = 0 Then
                        Codesite.TraceWarning("Test does not have Results." & _
                                                "Name: " & clsTest.NiceName)
                    Else
                        ExportCurrentTestExecutionResult(clsTest, objTable)
                    End If
                Else
                    Codesite.TraceError("Invalid TestID " & lngTestID)
                End If
            Case Else
                Codesite.TraceError("Invalid table type")
        End Select

    End Sub

    ''' <summary>
    ''' Lists the tests that match the table's qualification and assay class and have at least one
    ''' result, one row each: name, description, execution count, numeric status and status text.
    ''' The numeric status is the picture index, and the same value indexes the image-list keys for
    ''' the text. When no test matches, arrData and arrCellProperties are still Nothing when passed
    ''' to SetRowData.
    ''' </summary>
    Private Sub ExportAvailableTestTables(ByRef objTable As CReportTableData)
        ' Ignore possibility of no tests performed so far.
        Dim arrTableColumnNames() As String
        Dim arrTableColumnProperties() As Short
        Dim arrTableColumnWidth() As Double
        Dim arrTableColumnAlignments() As String
        Dim arrData() As String
        Dim arrCellProperties() As Short
        Dim arrPictures() As Object
        Dim i As Integer
        Dim ifcTest As ITest
        Dim enumAssayClass As AssayClassType_Constants
        Dim enumQual As QualificationType_Constants
        Dim m_Image As Image

        ' Rows are added one at a time with ReDim Preserve, so both row arrays start empty.
        arrData = Nothing

        arrCellProperties = Nothing

        ReDim arrTableColumnNames(4)
        ReDim arrTableColumnProperties(4)
        ReDim arrTableColumnWidth(4)
        ReDim arrTableColumnAlignments(4)
        arrTableColumnNames(0) = "Name"
        arrTableColumnNames(1) = "Description"
        arrTableColumnNames(2) = "Execution"
        arrTableColumnNames(3) = ""
        arrTableColumnNames(4) = "Status"
        arrTableColumnProperties(0) = 0
        arrTableColumnProperties(1) = 0
        arrTableColumnProperties(2) = 0
        arrTableColumnProperties(3) = 1
        arrTableColumnProperties(4) = 0
        arrTableColumnWidth(0) = 4
        arrTableColumnWidth(1) = 6
        arrTableColumnWidth(2) = 3
        arrTableColumnWidth(3) = 1
        arrTableColumnWidth(4) = 6
        arrTableColumnAlignments(0) = "General"
        arrTableColumnAlignments(1) = "General"
        arrTableColumnAlignments(2) = "General"
        arrTableColumnAlignments(3) = "General"
        arrTableColumnAlignments(4) = "General"

        ReDim arrPictures(frmDialog.cntlImageListTestStatus.Images.Count - 1)
        For i = 0 To frmDialog.cntlImageListTestStatus.Images.Count - 1
            m_Image = frmDialog.cntlImageListTestStatus.Images(i)
            arrPictures(i) = VB6.ImageToIPictureDisp(m_Image)
        Next

        ' The filter comes from the table itself, so each requested table lists one qualification
        ' and assay combination.
        enumQual = objTable.ValidationQualType
        enumAssayClass = objTable.ValidationAssayType
        i = 0

        For Each ifcTest In mCValidFileInfo.DiagDC.TestSet.Tests
            If ifcTest.Results.Count > 0 And _
            ifcTest.Qualification = enumQual And _
            ifcTest.AssayClass = enumAssayClass Then

                ' i advances only on a match, so matching tests fill consecutive rows with no
                ' gaps.
                ReDim Preserve arrData(i)
                ReDim Preserve arrCellProperties(i)
                ' CInt(Status) fills the picture column flagged 1. Keys(Status) turns the same
                ' number into the key text of the image at that position.
                arrData(i) = ifcTest.NiceName & objTable.CELLSEPERATOR & ifcTest.Description & objTable.CELLSEPERATOR & ifcTest.NumberOfExecutions & objTable.CELLSEPERATOR & CInt(ifcTest.Status) _
                             & objTable.CELLSEPERATOR & frmDialog.cntlImageListTestStatus.Images.Keys(ifcTest.Status)

                arrCellProperties(i) = -1
                i = i + 1
            End If
        Next

        ' Populate the table with tabular data, as per the Engineering Spec.
        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)
            .SetPictures(arrPictures)

        End With

    End Sub

    ''' <summary>
    ''' Two-column key/value layout with fixed rows for name, description, status text and
    ''' approximate time in seconds; a time of 90 shows as 90 s.
    ''' </summary>
    Private Sub ExportCurrentTestSpecification(ByVal ifcTest As ITest, ByRef objTable As CReportTableData)
        Dim arrTableColumnNames(1) As String
        Dim arrTableColumnProperties(1) As Short
        Dim arrTableColumnWidth(1) As Double
        Dim arrTableColumnAlignments(1) As String
        Dim arrData(3) As String
        Dim arrCellProperties(3) As Short

        arrTableColumnNames(0) = ""
        arrTableColumnNames(1) = ""
        arrTableColumnProperties(0) = 0
        arrTableColumnProperties(1) = 0
        arrTableColumnWidth(0) = 1
        arrTableColumnWidth(1) = 6
        arrTableColumnAlignments(0) = "General"
        arrTableColumnAlignments(1) = "General"
        arrData(0) = "Name:" & objTable.CELLSEPERATOR & ifcTest.NiceName
        arrData(1) = "Description:" & objTable.CELLSEPERATOR & ifcTest.Description

        ' The status text is the test-status image-list key at the position given by the status
        ' value.
        arrData(2) = "Test Status: " & objTable.CELLSEPERATOR & frmDialog.cntlImageListTestStatus.Images.Keys(ifcTest.Status)
        arrData(3) = "Approximate Time:" & objTable.CELLSEPERATOR & ifcTest.ApproximateTime & " s"

        arrCellProperties(0) = -1
        arrCellProperties(1) = -1
        arrCellProperties(2) = -1
        arrCellProperties(3) = -1

        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)
        End With
    End Sub

    ''' <summary>
    ''' Writes one row per limit as NiceName : Value Unit; a limit Gain with value 2 and unit dB
    ''' gives Gain : 2 dB. ExportReportTableData calls this only when the test has limits, so the
    ''' row arrays have at least one slot.
    ''' </summary>
    Private Shared Sub ExportCurrentTestLimits(ByVal ifcTest As ITest, ByRef objTable As CReportTableData)

        Dim arrTableColumnNames(0) As String
        Dim arrTableColumnProperties(0) As Short
        Dim arrTableColumnWidth(0) As Double
        Dim arrTableColumnAlignments(0) As String
        Dim arrData(ifcTest.Limits.Count - 1) As String
        Dim arrCellProperties(ifcTest.Limits.Count - 1) As Short
        Dim i As Integer

        arrTableColumnNames(0) = ""
        arrTableColumnProperties(0) = 0
        arrTableColumnWidth(0) = 1
        arrTableColumnAlignments(0) = "General"
        For i = 0 To ifcTest.Limits.Count - 1
            arrData(i) = ifcTest.Limits.ItemAt(i).NiceName & " : " & ifcTest.Limits.ItemAt(i).Value & " " & ifcTest.Limits.ItemAt(i).Unit
            arrCellProperties(i) = -1
        Next

        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)
        End With

    End Sub

    Private Shared Sub ExportCurrentTestRequirement(ByVal ifcTest As ITest, ByRef objTable As CReportTableData)
        ' Populate the table with tabular data, as per the Engineering Spec.

        Dim arrTableColumnNames(0) As String
        Dim arrTableColumnProperties(0) As Short
        Dim arrTableColumnWidth(0) As Double
        Dim arrTableColumnAlignments(0) As String
        ' Row arrays are sized from the requirement count. Each row reads NiceName : Description,
        ' and ExportReportTableData calls this only when that count is above zero.
        Dim arrData(ifcTest.Requirements.Count - 1) As String
        Dim arrCellProperties(ifcTest.Requirements.Count - 1) As Short
        Dim i As Integer

        arrTableColumnNames(0) = ""
        arrTableColumnProperties(0) = 0
        arrTableColumnWidth(0) = 1
        arrTableColumnAlignments(0) = "General"
        For i = 0 To ifcTest.Requirements.Count - 1
            arrData(i) = ifcTest.Requirements.ItemAt(i).NiceName & " : " & ifcTest.Requirements.ItemAt(i).Description
            arrCellProperties(i) = -1
        Next

        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)
        End With

    End Sub

    ''' <summary>
    ''' Writes one row per result, in collection order: index, date and time, numeric status used as
    ''' the picture index, status text taken from the execution-status image-list keys, and the
    ''' comment. Pictures come from the test-status list, as in the other builders.
    ''' </summary>
    Private Sub ExportCurrentTestExecutionTable(ByVal ifcTest As ITest, ByRef objTable As CReportTableData)
        Dim arrTableColumnNames() As String
        Dim arrTableColumnProperties() As Short
        Dim arrTableColumnWidth() As Double
        Dim arrTableColumnAlignments() As String
        Dim arrData() As String
        Dim arrCellProperties() As Short
        Dim i As Integer
        Dim ifcResult As IResult
        Dim arrPictures() As Object
        Dim m_Image As Image

        arrData = Nothing
        arrCellProperties = Nothing

        ReDim arrTableColumnNames(4)
        ReDim arrTableColumnProperties(4)
        ReDim arrTableColumnWidth(4)
        ReDim arrTableColumnAlignments(4)
        arrTableColumnNames(0) = "Execution #"
        arrTableColumnNames(1) = "Date and Time"
        arrTableColumnNames(2) = ""
        arrTableColumnNames(3) = "Status"
        arrTableColumnNames(4) = "Comment"
        arrTableColumnProperties(0) = 0
        arrTableColumnProperties(1) = 0
        arrTableColumnProperties(2) = 1
        arrTableColumnProperties(3) = 0
        arrTableColumnProperties(4) = 0
        arrTableColumnWidth(0) = 2
        arrTableColumnWidth(1) = 4
        arrTableColumnWidth(2) = 1
        arrTableColumnWidth(3) = 6
        arrTableColumnWidth(4) = 6
        arrTableColumnAlignments(0) = "General"
        arrTableColumnAlignments(1) = "General"
        arrTableColumnAlignments(2) = "General"
        arrTableColumnAlignments(3) = "General"
        arrTableColumnAlignments(4) = "General"

        ReDim arrPictures(frmDialog.cntlImageListTestStatus.Images.Count - 1)
        For i = 0 To frmDialog.cntlImageListTestStatus.Images.Count - 1
            m_Image = frmDialog.cntlImageListTestStatus.Images(i)
            arrPictures(i) = VB6.ImageToIPictureDisp(m_Image)
        Next

        ' i is reused as the row counter once the picture loop has finished.
        i = 0
        For Each ifcResult In ifcTest.Results
            ReDim Preserve arrData(i)
            ReDim Preserve arrCellProperties(i)

            arrData(i) = ifcResult.Index & _
                objTable.CELLSEPERATOR & _
                ifcResult.DateTime & _
                objTable.CELLSEPERATOR & _
                CInt(ifcResult.Status) & _
                objTable.CELLSEPERATOR & _
                frmDialog.cntlImageListExecutionStatus.Images.Keys(ifcResult.Status) & _
                objTable.CELLSEPERATOR & _
                ifcResult.Comment
            arrCellProperties(i) = -1
            i = i + 1
        Next

        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)

            .SetPictures(arrPictures)
        End With

    End Sub

    ''' <summary>
    ''' Builds the detail table for the execution selected by ValidationExecRunNo; its layout
    ''' depends on the test's execution engine. All arrays start empty, so an engine type with no
    ''' case here, or a named-values result with no values, still sets a table with no columns or
    ''' rows. The pictures array stays empty on every path.
    ''' </summary>
    Private Shared Sub ExportCurrentTestExecutionResult(ByVal ifcTest As ITest, ByRef objTable As CReportTableData)
        Dim arrTableColumnNames() As String
        Dim arrTableColumnProperties() As Short
        Dim arrTableColumnWidth() As Double
        Dim arrTableColumnAlignments() As String
        Dim arrData() As String
        Dim arrCellProperties() As Short
        Dim arrPictures() As Object
        Dim lngExecution As Integer
        Dim objDOMDocument As DOMDocument40
        Dim objDOMResult As IResult
        Dim objOXMLNode As IXMLDOMNode
        Dim objOuterXMLNode As IXMLDOMNode
        Dim ifcNodeList As IXMLDOMNodeList
        Dim ifcNodeList2 As IXMLDOMNodeList
        Dim objChildOXMLNode As IXMLDOMNode
        Dim i As Integer
        Dim k As Integer
        Dim m As Integer
        Dim strSignal As String
        Dim strOriginalData As String
        Dim strAnalysisData As String
        Dim strTemp As String

        lngExecution = objTable.ValidationExecRunNo
        ' With 3 results, execution 3 or higher traces an error and returns before the table is
        ' touched.
        If lngExecution > ifcTest.Results.Count - 1 Then
            Codesite.TraceError("Invalid execution number")
            Return
        End If

        objDOMResult = ifcTest.Results.ItemAt(lngExecution)

        arrTableColumnNames = System.Array.CreateInstance(GetType(String), 0)
        arrTableColumnProperties = System.Array.CreateInstance(GetType(Short), 0)
        arrTableColumnWidth = System.Array.CreateInstance(GetType(Double), 0)
        arrTableColumnAlignments = System.Array.CreateInstance(GetType(String), 0)
        arrData = System.Array.CreateInstance(GetType(String), 0)
        arrCellProperties = System.Array.CreateInstance(GetType(Short), 0)
        arrPictures = System.Array.CreateInstance(GetType(Object), 0)

        ' The named-values and WinModule engines list each named value in one column as NiceName :
        ' Value Unit, in collection order.
        Select Case ifcTest.ExecutionEngine
            Case ExecutionEngineType_Constants.ceNamedValues, ExecutionEngineType_Constants.ceWinModule
                If objDOMResult.NamedValues.Count > 0 Then
                    ReDim arrTableColumnNames(0)
                    ReDim arrTableColumnProperties(0)
                    ReDim arrTableColumnWidth(0)
                    ReDim arrTableColumnAlignments(0)
                    arrTableColumnNames(0) = ""
                    arrTableColumnProperties(0) = 0
                    arrTableColumnWidth(0) = 1
                    arrTableColumnAlignments(0) = "General"
                    ReDim arrData(objDOMResult.NamedValues.Count - 1)
                    ReDim arrCellProperties(objDOMResult.NamedValues.Count - 1)
                    For m = 0 To objDOMResult.NamedValues.Count - 1
                        arrData(m) = objDOMResult.NamedValues.ItemAt(m).NiceName & " : " & objDOMResult.NamedValues.ItemAt(m).Value & " " & objDOMResult.NamedValues.ItemAt(m).Unit
                        arrCellProperties(m) = -1
                    Next
                End If

            Case ExecutionEngineType_Constants.ceCommand
                ' A command result without text data returns before the table is set. Otherwise
                ' the text is loaded as XML synchronously, with external references not resolved,
                ' and each Lines/Line element becomes one row holding its text.
                If Not objDOMResult.TextResults.HasData Then Return
                objDOMDocument = New DOMDocument40Class()
                objDOMDocument.async = False
                objDOMDocument.resolveExternals = False
                objDOMDocument.loadXML(objDOMResult.TextResults.Data)
                ifcNodeList = objDOMDocument.selectNodes("Lines/Line")
                If ifcNodeList.length > 0 Then
                    ReDim arrTableColumnNames(0)
                    ReDim arrTableColumnProperties(0)
                    ReDim arrTableColumnWidth(0)
                    ReDim arrTableColumnAlignments(0)
                    arrTableColumnNames(0) = ""
                    arrTableColumnProperties(0) = 0
                    arrTableColumnWidth(0) = 1
                    arrTableColumnAlignments(0) = "General"
                    ReDim arrData(ifcNodeList.length - 1)
                    ReDim arrCellProperties(ifcNodeList.length - 1)

                    i = 0
                    For Each objOXMLNode In ifcNodeList
                        arrData(i) = objOXMLNode.text
                        arrCellProperties(i) = -1
                        i = i + 1
                    Next
                End If
            Case ExecutionEngineType_Constants.ceDiffXMLs
                ' Diff results are XML in which elements carrying a Cound attribute hold the
                ' differences. When no such element exists, a single row saying the XMLs are
                ' identical is written.
                If Not objDOMResult.TextResults.HasData Then Return
                objDOMDocument = New DOMDocument40Class()
                objDOMDocument.async = False
                objDOMDocument.resolveExternals = False
                objDOMDocument.loadXML(objDOMResult.TextResults.Data)
                ifcNodeList = objDOMDocument.selectNodes("//*[@Cound]")
                If ifcNodeList.length = 0 Then
                    ReDim arrTableColumnNames(0)
                    ReDim arrTableColumnProperties(0)
                    ReDim arrTableColumnWidth(0)
                    ReDim arrTableColumnAlignments(0)
                    arrTableColumnNames(0) = ""
                    arrTableColumnProperties(0) = 0
                    arrTableColumnWidth(0) = 1
                    arrTableColumnAlignments(0) = "General"
                    ReDim Preserve arrData(0)
                    ReDim Preserve arrCellProperties(0)
                    arrData(0) = "XMLs are identical"
                    arrCellProperties(0) = -1
                Else
                    ' The three columns are location, original value and analysis value. The two
                    ' value columns are narrow next to the location column.
                    arrTableColumnNames = New String(2) {}
                    arrTableColumnProperties = New Short(2) {}
                    arrTableColumnWidth = New Double(2) {}
                    arrTableColumnAlignments = New String(2) {}
                    arrTableColumnNames(0) = "Location"
                    arrTableColumnNames(1) = "OriginalData"
                    arrTableColumnNames(2) = "AnalysisData"
                    arrTableColumnProperties(0) = 0
                    arrTableColumnProperties(1) = 0
                    arrTableColumnProperties(2) = 0
                    arrTableColumnWidth(0) = 3
                    arrTableColumnWidth(1) = 0.5
                    arrTableColumnWidth(2) = 0.5
                    arrTableColumnAlignments(0) = "General"
                    arrTableColumnAlignments(1) = "General"
                    arrTableColumnAlignments(2) = "General"

                    k = 0

                    ' Each Error child of each flagged element adds one row, so k numbers rows
                    ' across all flagged elements. The cells of these rows are joined with a
                    ' literal | rather than CELLSEPERATOR.
                    For Each objOXMLNode In ifcNodeList
                        ifcNodeList2 = objOXMLNode.selectNodes("Error")
                        If ifcNodeList2.length > 0 Then
                            For Each objChildOXMLNode In ifcNodeList2
                                'Error is not optional, because a diffXML always checks <Error> nodes !
                                'Something like Error: OriginalData\..\..\Waistages\Waistage#0\Status\text = Sedimentation
                                ReDim Preserve arrData(k)
                                ReDim Preserve arrCellProperties(k)

                                ' When the error contains this marker phrase, the text after it
                                ' becomes the location, and the row reads Absent in the original
                                ' column and Present in the analysis column. The AnalysisData form
                                ' below swaps the two.
                                If InStr(objChildOXMLNode.text, "OriginalData keine Analyse mit Name") > 0 Then
                                    arrData(k) = NormalizeSpace(Mid(objChildOXMLNode.text, InStr(objChildOXMLNode.text, "OriginalData keine Analyse mit Name") + Len("OriginalData keine Analyse mit Name"))) & "|Absent|Present"
                                End If

                                If InStr(objChildOXMLNode.text, "AnalysisData keine Analyse mit Name") > 0 Then
                                    arrData(k) = NormalizeSpace(Mid(objChildOXMLNode.text, InStr(objChildOXMLNode.text, "AnalysisData keine Analyse mit Name") + Len("AnalysisData keine Analyse mit Name"))) & "|Present|Absent"
                                End If

                                ' An error whose text before the first colon is OriginalData is
                                ' paired with its next sibling node, which is read as the matching
                                ' AnalysisData entry. The location is the text before the #, and
                                ' each value is the text after text = . An original ending text =
                                ' Sedimentation and an analysis ending text = Present. give those
                                ' two value cells.
                                strTemp = SubstringBefore(objChildOXMLNode.text, ":")

                                If NormalizeSpace(strTemp) = "OriginalData" Then
                                    '... OriginalData\..\..\Waistages\Waistage#0\Status\text = Sedimentation
                                    strTemp = SubstringAfter(objChildOXMLNode.text, ":")
                                    strSignal = SubstringBefore(strTemp, "#")
                                    strSignal = NormalizeSpace(strSignal)
                                    strTemp = SubstringAfter(objChildOXMLNode.text, ":")
                                    strTemp = SubstringAfter(strTemp, "#")
                                    strOriginalData = SubstringAfter(strTemp, "text = ")
                                    objOuterXMLNode = objChildOXMLNode.nextSibling

                                    'AnalysisData: ...\Lanes\Lane#1\Marker\Lower\Time Status: text = Present.
                                    strTemp = SubstringAfter(objOuterXMLNode.text, ":")
                                    strTemp = SubstringAfter(strTemp, "#")
                                    strAnalysisData = SubstringAfter(strTemp, "text = ")
                                    arrData(k) = strSignal & "|" & strOriginalData & "|" & strAnalysisData

                                End If

                                ' k advances for every Error node, so an error that matches none
                                ' of the forms above leaves its row text unset.
                                arrCellProperties(k) = -1
                                k = k + 1
                            Next
                        End If
                    Next
                End If

        End Select


        ' Populate the table with tabular data, as per the Engineering Spec.

        With objTable
            .SetColumnProperties(arrTableColumnNames, arrTableColumnProperties, arrTableColumnWidth, arrTableColumnAlignments)
            .SetRowData(arrData, arrCellProperties)

            .SetPictures(arrPictures)
        End With
    End Sub

    ''' <summary>
    ''' Renders the signals of one execution as an image of the requested size. It fills the graph
    ''' on a new frmSignals form, takes the title and axis labels from the first signal collection
    ''' if there is one, otherwise from the first signal, writes the graph to a temporary file and
    ''' loads it into a new Bitmap. Errors are traced and rethrown.
    ''' </summary>
    Private Function GetSignalImage(ByVal ifcTest As ITest, ByVal lngExecutionNo As Integer, ByVal lngWidth As Integer, ByVal lngHeight As Integer) As Drawing.Image
        Dim frmSignals As frmSignals
        Dim ifcGraph As Interop.AgtGraphInterface.IAgtGraph
        Dim strImageFilename As String
        Dim ifcResult As IResult
        Dim ifcSignals As ISignals
        Dim strTitle As String
        Dim strXLabel As String
        Dim strYlabel As String
        Dim hDlg As Object
        Dim objTallalorGraph As Object
        Dim retImage As Drawing.Image

        frmSignals = New frmSignals
        ifcGraph = frmSignals.cntlSignals.GetOcx()
        strImageFilename = String.Empty

        Try
            Dim ifcSignalCollection As ISignalCollection
            Dim ifcSignal As ISignal

            retImage = Nothing
            ' An out-of-range execution returns Nothing. The Finally block below still resets the
            ' graph and closes the form.
            If lngExecutionNo > ifcTest.Results.Count - 1 Then
                Codesite.TraceError("Invalid execution number")
                Return Nothing
            End If

            ifcResult = ifcTest.Results.ItemAt(lngExecutionNo)

            strTitle = ""
            strXLabel = ""
            strYlabel = ""

            ' When signal collections exist, only the first collection's signals are plotted.
            If ifcResult.SignalCollections.Count > 0 Then
                ifcSignalCollection = ifcResult.SignalCollections.First
                strTitle = ifcSignalCollection.Title
                strXLabel = ifcSignalCollection.XLabel
                strYlabel = ifcSignalCollection.YLabel
                ifcSignals = ifcSignalCollection.Signals
            Else
                ifcSignals = ifcResult.Signals
                If ifcSignals.Count > 0 Then
                    ifcSignal = ifcSignals.First
                    strTitle = ifcSignal.Title
                    strXLabel = ifcSignal.XLabel
                    strYlabel = ifcSignal.YLabel
                End If
            End If

            ' The graph is filled before its handle is read, so the bitmap written below shows
            ' these signals.
            Call PopulateGraphFromSignals(ifcGraph, ifcSignals, strTitle, strXLabel, strYlabel)

            hDlg = ifcGraph.Handle

            ' With no handle, the method ends with retImage still Nothing and without creating a
            ' temp file.
            If hDlg Is Nothing Then Exit Try

            ' GetTempFileName creates an empty file on disk, so from this point Finally has a file
            ' to delete.
            strImageFilename = System.IO.Path.GetTempFileName

            objTallalorGraph = hDlg

            objTallalorGraph.GraphBackColor = ColorTranslator.ToOle(Color.White)
            objTallalorGraph.DeskColor = ColorTranslator.ToOle(Color.White)
            ' The second pair of assignments overrides the first with reportImageBackColor.
            objTallalorGraph.GraphBackColor = ColorTranslator.ToOle(reportImageBackColor)
            objTallalorGraph.DeskColor = ColorTranslator.ToOle(reportImageBackColor)
            objTallalorGraph.peactions = 2 ' Reset

            ' Width and Height arrive in twips and are divided into pixels; at 15 twips per pixel,
            ' 3000 by 1500 twips gives 200 by 100 pixels.
            objTallalorGraph.PEcopybitmaptofile(lngWidth / VB6.TwipsPerPixelX, lngHeight / VB6.TwipsPerPixelY, strImageFilename)

            ' Copying the file image into a new Bitmap and disposing the loaded image releases the
            ' file, so Finally can delete it.
            Using imgFromFile As Drawing.Image = System.Drawing.Image.FromFile(strImageFilename)
                retImage = New Bitmap(imgFromFile)
            End Using

        Catch ex As Exception
            retImage = Nothing
            Codesite.TraceError(ex.ToString)
            Throw
        Finally
            ' Cleanup runs on every path, including early returns and rethrown errors, so no graph
            ' state, form or temp file outlives the call.
            ifcGraph.Reset()
            frmSignals.Close()
            If strImageFilename <> String.Empty Then File.Delete(strImageFilename)
        End Try

        Return retImage

    End Function

    ''' <summary>
    ''' Creates a one-dimensional array of the given element type with lower bound 1; length 1 gives
    ''' one slot at index 1. GetImages and GetTables use it for the arguments they build.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As Type, ByVal length As Integer) As Array

        Dim arrayIndices As Array = System.Array.CreateInstance(GetType(Integer), 1)
        Dim arrayLength As Array

        arrayIndices(0) = 1
        arrayLength = System.Array.CreateInstance(GetType(Integer), 1)
        arrayLength(0) = length

        Return Array.CreateInstance(type, arrayLength, arrayIndices)
    End Function

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).

    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Passing True releases the dialog, and the flag makes later calls do nothing. The flag is
        ' set even when disposing is False, so the dialog is then never disposed here.
        If Not Me.disposedValue Then
            If disposing Then
                Me.frmDialog.Dispose()
            End If
        End If
        Me.disposedValue = True
    End Sub

    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' This code added by Visual Basic to correctly implement the disposable pattern.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code.  Put cleanup code in Dispose(ByVal disposing As Boolean) above.
        Dispose(True)
        ' Suppressing finalization tells the runtime that cleanup has already run for this
        ' instance.
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class
