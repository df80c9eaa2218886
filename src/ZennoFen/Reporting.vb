' Serves the report manager's callback interface for one data container: it hands out the
' container, reads and formats values from it, and gets printable images and tables by invoking UI
' components of the host. Init must run first, because every callback reads the container and host
' interfaces it stores. Image and table requests pack the caller's array plus one trailing
' argument into a one-based argument array and send it with a single print event ID to a component
' chosen by type. Log messages go to one of three logbooks, and progress goes to the host status
' bar. ReportStart and ReportEnd share a flag so the cursor is restored only after a start.
Imports System.Windows.Forms
Imports Interop
Imports VB6 = Microsoft.VisualBasic.Compatibility.VB6

''' <summary>
''' Each Private member with an Implements clause is reached only through the report manager's
''' callback interface, not by name on this class.
''' </summary>
Friend Class Reporting
    Implements AgtReportManager.IAgtReporterCallBack

#Region "Declarations"

    'Assay Details table constants:	

    Private Const ASSAY_CLASS As String = "AssayClass"
    Private Const ASSAY_TYPE As String = "AssayType"
    Private Const LADDERID As String = "LadderId"
    Private Const SMEAR_SPECIFIED As String = "SmearSpecified"

    Private Const PRODUCT_INFO As String = "ProductInfo"
    Private Const PRODUCT_VERSION As String = "ProductVersion"
    Private Const COPYRIGHT_INFO As String = "CopyrightInfo"
    Private Const STANDARD_CURVE As String = "StandardCurve"
    Private Const CALIBRATION_ANALYSIS As String = "CalibrationAnalysis"
    Private Const FILETYPE_DATA As String = "DataFileType"


    'Data Files Table Constatns:
    Private Const FILE_TYPE As String = "FileType"
    Private Const DATA_FILE_VERSION As String = "DataFileVersion"

    ''' <summary>
    ''' These consts define the format of the XML report definitions
    ''' </summary>
    ''' <remarks></remarks>
    Private Const ASSAY_TABLE_DETAILS As String = "AssayTableDetails"


    ''' <summary>
    ''' Set by Init and read without null checks by the callbacks, so Init has to run before the
    ''' report manager calls any of them.
    ''' </summary>
    Private mifcAgtUIContainer As AgtUIFramework.IAgtUIContainer
    Private mifcAgtAppContext As AgtUIFramework.IAgtAppContext
    Private mifcAgtUIFWInteraction As AgtUIFramework.IAgtUIFWInteraction
    Private mifcAgtLogObject As AgtLogObject.IEventLog

    ''' <summary>
    ''' Container being reported on; GetDC returns it, GetValue queries it by access string, and the
    ''' sample and assay helpers walk its first chip's first file or assay body.
    ''' </summary>
    Private mdc As AgtDataContainer.IAgtVespucciDC
    ''' <summary>
    ''' Raised by ReportStart and cleared by ReportEnd, so an end with no matching start does not
    ''' touch the cursor.
    ''' </summary>
    Private mbReportStarted As Boolean

    Private mobjProperties As VBRUN.PropertyBag

#End Region

#Region "Methods"

    ''' <summary>
    ''' Keeps the container to report on and the host's objects that the callbacks use; must run
    ''' before the report manager is given this callback.
    ''' </summary>
    Friend Sub Init(ByVal dc As AgtDataContainer.IAgtVespucciDC, ByVal ifcAgtUIContainer As AgtUIFramework.IAgtUIContainer, ByVal ifcAgtAppContext As AgtUIFramework.IAgtAppContext, ByVal ifcAgtUIFWInteraction As AgtUIFramework.IAgtUIFWInteraction)
        mdc = dc
        mifcAgtUIContainer = ifcAgtUIContainer
        mifcAgtAppContext = ifcAgtAppContext
        ' The log object is fetched from the app context once here, and LogEvent writes through
        ' this cached reference.
        mifcAgtLogObject = mifcAgtAppContext.Log
        mifcAgtUIFWInteraction = ifcAgtUIFWInteraction
    End Sub

    Private Function IAgtReporterCallBack_GetDC() As Object Implements AgtReportManager._IAgtReporterCallBack.GetDC
        Return mdc
    End Function

    Private Function IAgtReporterCallBack_GetTests(ByRef objVarTestArray As System.Array) As Integer Implements AgtReportManager._IAgtReporterCallBack.GetTests
        IAgtReporterCallBack_GetTests = -1
    End Function

    Private Sub IAgtReporterCallBack_LogEvent(ByVal strDescription As String, Optional ByVal intLogType As Short = 0) Implements AgtReportManager._IAgtReporterCallBack.LogEvent
        ' intLogType picks the logbook. 0 writes to the instrument log with the chipset logbook, 1
        ' writes to the run log with no logbook object, and 2 writes to the system logbook. Any
        ' other value logs nothing. Every entry is informational with the source "Report Manager".
        If intLogType = 0 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Report Manager", SystemDataAccess.EventType.EventType_Information, SystemDataAccess.Source.srcApplication, SystemDataAccess.Category.Interactions, SystemDataAccess.SubCategory.None, mdc.Chipset.LogBook, AgtLogObject.LogBook.LOGBOOK_Instrument_Log)
        ElseIf intLogType = 1 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Report Manager", SystemDataAccess.EventType.EventType_Information, SystemDataAccess.Source.srcApplication, SystemDataAccess.Category.Interactions, SystemDataAccess.SubCategory.None, Nothing, AgtLogObject.LogBook.LOGBOOK_Run_Log)
        ElseIf intLogType = 2 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Report Manager", SystemDataAccess.EventType.EventType_Information, SystemDataAccess.Source.srcApplication, SystemDataAccess.Category.Interactions, SystemDataAccess.SubCategory.None, mdc.Chipset.LogBook, AgtLogObject.LogBook.SystemLogBook)
        End If
    End Sub

    Private ReadOnly Property IAgtReporterCallBack_ReadProperties() As VBRUN.PropertyBag Implements AgtReportManager._IAgtReporterCallBack.ReadProperties
        Get
            Return mobjProperties
        End Get
    End Property

    Private Sub IAgtReporterCallBack_ReportStart() Implements AgtReportManager._IAgtReporterCallBack.ReportStart
        ' Asks the host, with a null interface pointer and an empty argument array, to switch to
        ' the busy cursor before the flag records that a report is running.
        mifcAgtAppContext.Update(ApplicationConstants.NULL_IFW_PTR, ApplicationConstants.eUIFW_SaveCancelCursor, System.Array.CreateInstance(GetType(Object), 0))
        mbReportStarted = True
    End Sub

    Private Sub IAgtReporterCallBack_ReportEnd() Implements AgtReportManager._IAgtReporterCallBack.ReportEnd
        ' Guards against restoring the cursor when ReportStart never ran or ReportEnd is called
        ' twice.
        If Not mbReportStarted Then Exit Sub
        mifcAgtAppContext.Update(ApplicationConstants.NULL_IFW_PTR, ApplicationConstants.eUIFW_RestoreCursor, System.Array.CreateInstance(GetType(Object), 0))
        mbReportStarted = False
    End Sub

    Private Function IAgtReporterCallBack_GetImages(ByVal eImageType As AgtReportManager.enumUIComponentImageType, ByRef objVarImageArray As System.Array, ByVal blnAsInGridMode As Boolean) As Boolean Implements AgtReportManager._IAgtReporterCallBack.GetImages

        Dim objVarArgsArray As System.Array
        Dim objVarIDs As System.Array
        Dim intCount As Short

        Try

            ' Both arrays are one-based with a single slot at index 1. The ID slot holds the image
            ' print event, and the argument slot holds the packed parameter array.
            objVarIDs = CreateOneBasedArray(GetType(Integer), 1)
            objVarArgsArray = CreateOneBasedArray(GetType(Object), 1)
            objVarIDs(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_GET_IMAGES_FOR_PRINT

            ' A VB array declared with upper bound Length has Length+1 slots. The caller's entries
            ' fill 0..Length-1 and the grid-mode flag takes the extra slot; for example, 2 images
            ' give 3 slots with the flag at index 2.
            Dim tMethodParameters(objVarImageArray.Length) As [Object]

            For intCount = 0 To CShort(objVarImageArray.Length - 1)
                tMethodParameters(intCount) = objVarImageArray(intCount)
            Next
            ' After the loop the counter equals Length, so this is the trailing slot; for an empty
            ' caller array the loop body never runs and the flag lands at index 0.
            tMethodParameters(intCount) = blnAsInGridMode
            objVarArgsArray.SetValue(VB6.CopyArray(tMethodParameters), 1)

            ' The image type only selects which component ProgID receives the same packed
            ' arguments; an unknown type is traced and reported as False without invoking
            ' anything.
            Select Case eImageType

                Case AgtReportManager.enumUIComponentImageType.eAgtReportDotPlotCtrl
                    mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentImageType.eAgtReportHistoCtrl
                    mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentImageType.eAgtReportGelCtrl
                    mifcAgtUIContainer.InvokeUIComp("agtuicompgelcontrol.agtuicompgel", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentImageType.eAgtReportEPGCtrl
                    mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentImageType.eAgtReportChipSummaryCtrl
                    mifcAgtUIContainer.InvokeUIComp("agtuicompchipsummary.agtchipsummary", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case Else
                    ApplicationConstants.Codesite.TraceError("Invalid image type in GetImages()")
                    Return False
            End Select

            Return True

        Catch exception As Exception
            ApplicationConstants.Codesite.TraceError(exception.ToString)

        End Try

    End Function

    Private Function IAgtReporterCallBack_GetSamplesRun(ByRef bSamplesRun As System.Array) As Short Implements AgtReportManager._IAgtReporterCallBack.GetSamplesRun
        Dim ifcDASample As AgtDataContainer.ISample
        Dim intWellID As Integer
        Dim intHighestWellID As Integer = -1

        ' The first pass finds the highest well index among the first file's samples, so the
        ' result array can be indexed directly by well index.
        With mdc.Chipset.Chips.First.Files.First.Samples
            For Each ifcDASample In mdc.Chipset.Chips.First.Files.First.Samples
                intWellID = CInt(ifcDASample.Index())
                intHighestWellID = CInt(IIf(intWellID > intHighestWellID, intWellID, intHighestWellID))
            Next
        End With

        ' For indexes 0, 1 and 3 the array has 4 entries, and index 2, which has no sample, stays
        ' False. With no samples the highest index stays -1 and the array is empty.
        bSamplesRun = System.Array.CreateInstance(GetType(Boolean), intHighestWellID + 1)

        Dim intnbrSamplesRun As Short = 0

        With mdc.Chipset.Chips.First.Files.First.Samples
            For Each ifcDASample In mdc.Chipset.Chips.First.Files.First.Samples
                intWellID = CInt(ifcDASample.Index())
                ' The second pass records HasData per well and counts the wells that have data; in
                ' the example above, data in wells 0 and 3 returns 2.
                bSamplesRun(intWellID) = ifcDASample.HasData
                intnbrSamplesRun = CShort(IIf(bSamplesRun(intWellID), intnbrSamplesRun + 1, intnbrSamplesRun))
            Next
        End With

        IAgtReporterCallBack_GetSamplesRun = intnbrSamplesRun

    End Function

    Private Function IAgtReporterCallBack_GetTables(ByVal eTableType As AgtReportManager.enumUIComponentTableType, ByRef objVarTableArray As System.Array, Optional ByRef bExcludeMarker As Boolean = False) As Boolean Implements AgtReportManager._IAgtReporterCallBack.GetTables
        Dim objVarArgsArray As System.Array
        Dim objVarIDs As System.Array
        Dim intCount As Short

        Try

            ' Packing matches GetImages, except that the event ID is the table print event and the
            ' trailing slot carries bExcludeMarker.
            objVarIDs = CreateOneBasedArray(GetType(Integer), 1)
            objVarArgsArray = CreateOneBasedArray(GetType(Object), 1)
            objVarIDs(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_GET_TABLE_FOR_PRINT

            Dim tMethodParameters(objVarTableArray.Length) As [Object]

            For intCount = 0 To CShort(objVarTableArray.Length - 1)
                tMethodParameters(intCount) = objVarTableArray(intCount)
            Next
            tMethodParameters(intCount) = bExcludeMarker
            objVarArgsArray.SetValue(VB6.CopyArray(tMethodParameters), 1)

            Select Case eTableType

                Case AgtReportManager.enumUIComponentTableType.eAgtReportChipSummaryTable
                    ' The chip summary component also serves images; the event ID in objVarIDs
                    ' tells it whether a table or an image is requested.
                    mifcAgtUIContainer.InvokeUIComp("agtuicompchipsummary.agtchipsummary", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentTableType.eAgtReportAssayPropertiesTable
                    mifcAgtUIContainer.InvokeUIComp("agtuicompassayprop.agtassayproperties", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentTableType.eAgtReportOutRangeMarkerTable
                    mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentTableType.eAgtReportHistogramTable
                    mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case AgtReportManager.enumUIComponentTableType.eAgtReportEPGPeakTable
                    mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                ' All three logbook tables go to one component. The trailing slot, which held
                ' bExcludeMarker, is overwritten with the table type and the argument array is
                ' packed again, so the component receives which logbook is requested.
                Case AgtReportManager.enumUIComponentTableType.eAgtReportChipLogbookTable, AgtReportManager.enumUIComponentTableType.eAgtReportAssayLogbookTable, AgtReportManager.enumUIComponentTableType.eAgtReportMachineLogbookTable

                    'define a specific type for printing the relative path to the reporting plugins
                    'instead of changing the interface in the callback and Vespucci Data Container
                    tMethodParameters(intCount) = eTableType
                    objVarArgsArray.SetValue(VB6.CopyArray(tMethodParameters), 1)
                    mifcAgtUIContainer.InvokeUIComp("agtuicomplogbook.agtlogbook", objVarIDs, objVarArgsArray, AgtUIFramework.AgtUIContainerTypes.agtDialogContainer)

                Case Else
                    ApplicationConstants.Codesite.TraceError("Invalid table type in GetTables()")
                    Return False
            End Select

            ' True only means a component was invoked; unknown types return False here and
            ' exceptions return the default False.
            Return True

        Catch exception As Exception
            ApplicationConstants.Codesite.TraceError(exception.ToString)

        End Try

    End Function

    Private Function IAgtReporterCallBack_GetValue(ByVal strAccessString As String) As Object Implements AgtReportManager._IAgtReporterCallBack.GetValue

        Dim singleData As Single
        Dim value As Object = Nothing

        Try
            ' Non-floating results are returned exactly as the data access layer gives them. If
            ' the lookup throws, the error is traced and Nothing is returned.
            value = GetValueUsingAccessString(mdc, strAccessString)
            If VarType(value) = VariantType.Double Or VarType(value) = VariantType.Single Then
                singleData = CSng(value)
                ' A floating value of -1 is shown as "-", and others get two decimals, for example
                ' 3.5 becomes "3.50".
                If singleData = -1.0# Then
                    value = "-"
                Else
                    value = VB6.Format(value, "0.00")
                End If
            End If
        Catch exception As Exception
            ApplicationConstants.Codesite.TraceError(exception.ToString)
        End Try
        Return value

    End Function

    Private Sub IAgtReporterCallBack_ProgressTask(ByVal Value As Integer, ByVal Max As Integer) Implements AgtReportManager._IAgtReporterCallBack.ProgressTask
        Try

            With mifcAgtUIFWInteraction
                .StatusBar.Text = "Printing Report..."
                ' Max is assigned before Value, and when Value reaches Max the bar is zeroed and
                ' the status text cleared so nothing stays shown after the last step.
                .ProgressBar.Max = Max
                .ProgressBar.Value = Value

                If Value = Max Then
                    .ProgressBar.Value = 0
                    .StatusBar.Text = ""
                End If

            End With

            ' Lets the host window repaint the status bar and progress bar while the report keeps
            ' running on the same thread.
            Application.DoEvents()
        Catch exception As Exception
            ApplicationConstants.Codesite.TraceError(exception.ToString)
        End Try
    End Sub

    Private Shared Function GetValueUsingAccessString(ByVal dc As AgtDataContainer.IAgtVespucciDC, ByVal strAccessString As String) As Object
        ' Shared wrapper around the container's access-string lookup, used by GetValue.
        Return dc.AgtDataAccess.Get(strAccessString)
    End Function

    Private Function GetSmearSpecifiedSampleString() As String
        Dim ifcSample As AgtDataContainer.ISample
        Dim strSmearSpecifiedString As String = ""

        ' Produces one flag per sample of the first file in enumeration order: "1" when the sample
        ' has smear analysis entries and the first one applies, otherwise "0".
        For Each ifcSample In mdc.Chipset.Chips.First.Files.First.Samples
            If ifcSample.DASampleSetpoints.DAMSmearAnalysis.Count > 0 Then
                If ifcSample.DASampleSetpoints.DAMSmearAnalysis.First.Apply() Then
                    strSmearSpecifiedString = String.Format("{0}1", strSmearSpecifiedString)
                Else
                    strSmearSpecifiedString = String.Format("{0}0", strSmearSpecifiedString)
                End If
            Else
                strSmearSpecifiedString = String.Format("{0}0", strSmearSpecifiedString)
            End If
            strSmearSpecifiedString = String.Format("{0},", strSmearSpecifiedString)
        Next
        ' Drops the trailing comma; the length check keeps an empty sample list as an empty
        ' string. Three samples with only the second applied give "0,1,0".
        If Len(strSmearSpecifiedString) > 0 Then strSmearSpecifiedString = Mid$(strSmearSpecifiedString, 1, Len(strSmearSpecifiedString) - 1)

        Return strSmearSpecifiedString

    End Function

    Private Function GetNoOfTablesForAssayDetails() As Integer
        Dim bSelected As Boolean
        Dim intCount As Integer
        Dim ifcDAMFragmentChannel As AgtDataContainer.IDAMFragment_Channel
        Dim ifcDHDLRegionDetectionChannel As AgtDataContainer.IDAMHDLRegionDetection_Channel
        Dim ifcDAMIntegrators_Channel As AgtDataContainer.IDAMIntegrator_Channel
        Dim ifcDAMIntegrator2_Channel As AgtDataContainer.IDAMIntegrator2_Channel
        Dim ifcDAMIntegrator As Object = Nothing

        Dim ifcDAMSavGolayChannel As AgtDataContainer.IDAMSavitzkyGolay_Channel

        ' Pico assays count 3 tables. RNA assays build the count below, and any other chipset type
        ' falls through with the default 0.
        If mdc.Chipset.Type = AgtDataContainer.TypeConstants.TYPE_PICO Then
            GetNoOfTablesForAssayDetails = 3
        ElseIf mdc.Chipset.Type = AgtDataContainer.TypeConstants.TYPE_RNA Then
            ' RNA starts from 2 tables and adds one for each applied integrator, Savitzky-Golay
            ' and fragment setpoint, plus 2 when HDL region detection entries exist.
            intCount = 2
            bSelected = False
            With mdc.Chipset.Chips.First.AssayBody.DASampleSetpoints.DAMIntegrator2
                ' A nonzero Count acts as True. The newer integrator collection is checked first,
                ' and the older one is consulted only when the newer one is empty.
                If .Count Then
                    ifcDAMIntegrator2_Channel = .Item(ApplicationConstants.INTEGRATION)
                    bSelected = ifcDAMIntegrator2_Channel.Apply()
                    If bSelected Then
                        ifcDAMIntegrator = .Item(ApplicationConstants.INTEGRATION)
                    End If
                Else
                    With mdc.Chipset.Chips.First.AssayBody.DASampleSetpoints.DAMIntegrator
                        If .Count Then
                            ifcDAMIntegrators_Channel = .Item(ApplicationConstants.INTEGRATION)
                            bSelected = ifcDAMIntegrators_Channel.Apply()
                            If bSelected Then
                                ifcDAMIntegrator = .Item(ApplicationConstants.INTEGRATION)
                            End If
                        End If
                    End With
                End If
            End With
            ' ifcDAMIntegrator is set only when the chosen integrator applies, so it stands in for
            ' the selection flag here.
            If Not ifcDAMIntegrator Is Nothing Then
                intCount = intCount + 1
            End If
            bSelected = False
            With mdc.Chipset.Chips.First.AssayBody.DASampleSetpoints.DAMSavitzkyGolay
                If .Count Then
                    ifcDAMSavGolayChannel = .Item(ApplicationConstants.SAVITZKY_GOLAY)
                    bSelected = ifcDAMSavGolayChannel.Apply()
                    If bSelected Then intCount = intCount + 1
                End If
            End With

            bSelected = False
            With mdc.Chipset.Chips.First.AssayBody.DASampleSetpoints.DAMFragment
                If .Count Then
                    ifcDAMFragmentChannel = .Item(ApplicationConstants.FRAGMENT)
                    bSelected = ifcDAMFragmentChannel.Apply()
                    If bSelected Then
                        intCount = intCount + 1
                    End If
                End If
            End With

            With mdc.Chipset.Chips.First.AssayBody.DASampleSetpoints.DAMHDLRegionDetection
                ' This adds 2 whenever any HDL region detection entry exists, without checking
                ' Apply. For example, an applied integrator and fragment plus HDL entries give
                ' 2+1+1+2 = 6.
                If .Count Then

                    'For burst analysis calculations we need to add 2 more table for the 
                    'HDL and LDL data
                    intCount = intCount + 2
                End If
            End With

            GetNoOfTablesForAssayDetails = intCount

        End If
    End Function

    ''' <summary>
    ''' Builds an array whose lower bound is 1 through Array.CreateInstance with explicit bounds, so
    ''' callers index it from 1 to length. A length of 1 gives one slot at index 1.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As System.Type, ByVal length As Integer) As System.Array

        Dim arrayBounds As System.Array
        Dim arrayLength As System.Array

        arrayBounds = System.Array.CreateInstance(GetType(Integer), 1)
        arrayBounds(0) = 1

        arrayLength = System.Array.CreateInstance(GetType(Integer), 1)
        arrayLength(0) = length

        CreateOneBasedArray = System.Array.CreateInstance(type, arrayLength, arrayBounds)

    End Function

#End Region

End Class
