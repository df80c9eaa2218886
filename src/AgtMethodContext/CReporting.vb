' Serves as the report manager's callback object: it hands over the data container, header
' properties, sample flags, formatted values, log entries and progress updates, and passes image
' and table requests on to UI components. Init must run before any callback because it sets every
' field and builds the property bag once. ReportStart and ReportEnd share a flag so the UI is
' unlocked only after it was locked. GetImages and GetTables pack the caller's arguments into
' one-based arrays and call InvokeUIComp on the component for the requested type.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.Compatibility

Friend Class CReporting
    Implements Interop.AgtReportManager.IAgtReporterCallBack

    ''' <summary>
    ''' Key names for the property bag that ReadProperties returns. Init writes values under several
    ''' of them.
    ''' </summary>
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
    Private Const FILE_TYPE As String = "FileType"
    Private Const DATA_FILE_VERSION As String = "DataFileVersion"
    Private Const ASSAY_TABLE_DETAILS As String = "AssayTableDetails"
    ''' <summary>
    ''' Framework objects are stored by Init and used later by the callbacks: the container for
    ''' InvokeUIComp, the app context for UI lock events, and the interaction object for the status
    ''' and progress bars.
    ''' </summary>
    Private mifcAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer
    Private mifcAgtAppContext As Interop.AgtUIFramework.IAgtAppContext
    Private mifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction
    Private mifcAgtLogObject As Interop.AgtLogObject.IEventLog
    Private mdc As Interop.AgtDataContainer.IAgtVespucciDC
    ''' <summary>
    ''' Set by ReportStart and cleared by ReportEnd, so ReportEnd sends the unlock event only once
    ''' per start. A ReportEnd without a start does nothing.
    ''' </summary>
    Private mbReportStarted As Boolean
    ''' <summary>
    ''' Built only in Init, so the header values show the data container as it was when Init ran.
    ''' </summary>
    Private mobjProperties As VBRUN.PropertyBag

    ''' <summary>
    ''' Keeps the container and the framework objects the callbacks use, and fills the property bag
    ''' that the report manager reads for the report's header: product, assay and the number of
    ''' assay detail tables.
    ''' </summary>
    Public Sub Init(ByVal dc As Interop.AgtDataContainer.IAgtVespucciDC, ByVal ifcAgtUIContainer As Interop.AgtUIFramework.IAgtUIContainer, ByVal ifcAgtAppContext As Interop.AgtUIFramework.IAgtAppContext, ByVal ifcAgtUIFWInteraction As Interop.AgtUIFramework.IAgtUIFWInteraction)
        mdc = dc
        mifcAgtUIContainer = ifcAgtUIContainer
        mifcAgtAppContext = ifcAgtAppContext
        mifcAgtUIFWInteraction = ifcAgtUIFWInteraction
        ' LogEvent writes through this log object.
        mifcAgtLogObject = mifcAgtAppContext.Log
        mbReportStarted = False

        mobjProperties = New VBRUN.PropertyBag
        mobjProperties.WriteProperty(PRODUCT_INFO, mifcAgtAppContext.AppName)
        mobjProperties.WriteProperty(PRODUCT_VERSION, mifcAgtAppContext.AppVersion)
        mobjProperties.WriteProperty(COPYRIGHT_INFO, mifcAgtAppContext.CopyrightInfo)
        ' The assay class comes from the first chip only.
        mobjProperties.WriteProperty(ASSAY_CLASS, mdc.Chipset.Chips.First.AssayHeader.Class)
        mobjProperties.WriteProperty(ASSAY_TYPE, mdc.Chipset.Type)
        mobjProperties.WriteProperty(FILE_TYPE, mdc.Chipset.FileType)
        ' The smear flags and the table count are computed at this point, not when the report
        ' runs.
        mobjProperties.WriteProperty(SMEAR_SPECIFIED, GetSmearSpecifiedSampleString())
        mobjProperties.WriteProperty(ASSAY_TABLE_DETAILS, GetNoOfTablesForAssayDetails())
    End Sub

    ''' <summary>
    ''' Returns the container given to Init, typed as Object for the callback interface.
    ''' </summary>
    Function GetDC() As Object Implements Interop.AgtReportManager._IAgtReporterCallBack.GetDC
        GetDC = mdc
    End Function

    ''' <summary>
    ''' Always returns -1, and the passed array is left untouched.
    ''' </summary>
    Function GetTests(ByRef objVarTestArray As System.Array) As Integer Implements Interop.AgtReportManager._IAgtReporterCallBack.GetTests
        GetTests = -1
    End Function


    ''' <summary>
    ''' Types 0 and 2 both write an information entry to the first chip's run logbook. Type 1 writes
    ''' to the system logbook with no chipset logbook. Any other value is ignored.
    ''' </summary>
    Sub LogEvent(ByVal strDescription As String, Optional ByVal intLogType As Short = 0) Implements Interop.AgtReportManager._IAgtReporterCallBack.LogEvent
        If intLogType = 0 Then
            mifcAgtLogObject.AddLogItem((strDescription), 0, 0, "Report Manager", Interop.SystemDataAccess.EventType.EventType_Information, Interop.SystemDataAccess.Source.srcApplication, Interop.SystemDataAccess.Category.Interactions, Interop.SystemDataAccess.SubCategory.None, mdc.Chipset.LogBook, Interop.AgtLogObject.LogBook.LOGBOOK_Run_Log)
        ElseIf intLogType = 1 Then
            mifcAgtLogObject.AddLogItem((strDescription), 0, 0, "Report Manager", Interop.SystemDataAccess.EventType.EventType_Information, Interop.SystemDataAccess.Source.srcApplication, Interop.SystemDataAccess.Category.Interactions, Interop.SystemDataAccess.SubCategory.None, Nothing, Interop.AgtLogObject.LogBook.SystemLogBook)
        ElseIf intLogType = 2 Then
            mifcAgtLogObject.AddLogItem((strDescription), 0, 0, "Report Manager", Interop.SystemDataAccess.EventType.EventType_Information, Interop.SystemDataAccess.Source.srcApplication, Interop.SystemDataAccess.Category.Interactions, Interop.SystemDataAccess.SubCategory.None, mdc.Chipset.LogBook, Interop.AgtLogObject.LogBook.LOGBOOK_Run_Log)
        End If
    End Sub

    Public ReadOnly Property ReadProperties() As VBRUN.PropertyBag Implements Interop.AgtReportManager._IAgtReporterCallBack.ReadProperties
        Get
            ReadProperties = mobjProperties
        End Get
    End Property

    Sub ReportStart() Implements Interop.AgtReportManager._IAgtReporterCallBack.ReportStart
        ' Sends the lock event to the application before printing or export starts. ReportEnd
        ' sends the matching unlock event.
        mifcAgtAppContext.Update(0, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT)
        mbReportStarted = True
    End Sub

    Sub ReportEnd() Implements Interop.AgtReportManager._IAgtReporterCallBack.ReportEnd
        If Not mbReportStarted Then Exit Sub
        mifcAgtAppContext.Update(0, modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT)
        mbReportStarted = False
    End Sub

    ''' <summary>
    ''' Returns True only when the image type maps to a known component. An unknown type, or any
    ''' error, returns False, because the error handler exits without setting the result.
    ''' </summary>
    Function GetImages(ByVal eImageType As Interop.AgtReportManager.enumUIComponentImageType, ByRef objVarImageArray As System.Array, ByVal blnAsInGridMode As Boolean) As Boolean Implements Interop.AgtReportManager._IAgtReporterCallBack.GetImages
        On Error GoTo GetImagesErr

        Dim arrEventIds As System.Array
        Dim arrArgs As System.Array
        Dim vntArgValues() As Object
        Dim intIndex As Short

        ' The event-id array and the argument array are one-based with a single element, so both
        ' are filled at index 1.
        arrEventIds = CreateOneBasedArray(GetType(Integer), 1)
        arrArgs = CreateOneBasedArray(GetType(Object), 1)

        arrEventIds(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_GET_IMAGES_FOR_PRINT

        ' Copies the caller's elements 0..UBound and adds the grid-mode flag after them. For
        ' example, an array with UBound 1 gives three slots, and the flag lands at index 2 because
        ' the loop leaves intIndex at UBound+1.
        ReDim vntArgValues(UBound(objVarImageArray) + 1)
        For intIndex = 0 To UBound(objVarImageArray)
            vntArgValues(intIndex) = objVarImageArray(intIndex)
        Next
        vntArgValues(intIndex) = blnAsInGridMode
        ' The packed values go to the component as one array inside the single argument slot.
        arrArgs(1) = VB6.CopyArray(vntArgValues)

        Select Case eImageType
            Case Interop.AgtReportManager.enumUIComponentImageType.eAgtReportDotPlotCtrl
                mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentImageType.eAgtReportHistoCtrl
                mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentImageType.eAgtReportGelCtrl
                mifcAgtUIContainer.InvokeUIComp("agtuicompgelcontrol.agtuicompgel", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentImageType.eAgtReportEPGCtrl
                mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentImageType.eAgtReportChipSummaryCtrl
                mifcAgtUIContainer.InvokeUIComp("agtuicompchipsummary.agtchipsummary", arrEventIds, arrArgs)

            Case Else
                GetImages = False
                Exit Function
        End Select

        GetImages = True
        Exit Function
GetImagesErr:
        Exit Function

    End Function

    ''' <summary>
    ''' Builds a Boolean array indexed by sample index and returns how many samples have data. For
    ''' example, samples with indices 0, 2 and 5, where 0 and 5 have data, give a six-element array
    ''' with True at 0 and 5 and a return of 2. Gaps stay False. Only the first chip's first file is
    ''' used.
    ''' </summary>
    Function GetSamplesRun(ByRef bSamplesRun As System.Array) As Short Implements Interop.AgtReportManager._IAgtReporterCallBack.GetSamplesRun
        Dim lstSamples As Interop.AgtDataContainer.ISamples
        Dim objSample As Interop.AgtDataContainer.ISample
        Dim i As Integer
        Dim datacount As Short

        lstSamples = mdc.Chipset.Chips.First.Files.First.Samples

        'get the highest index for samples
        Dim maxindex As Integer = -1
        For Each objSample In lstSamples
            i = objSample.Index()
            maxindex = IIf(i > maxindex, i, maxindex)
        Next

        ' The size is the highest index plus one, so every sample's Index can be written directly
        ' without a bounds error.
        bSamplesRun = System.Array.CreateInstance(GetType(Boolean), maxindex + 1)

        datacount = 0
        For Each objSample In lstSamples
            i = objSample.Index()
            bSamplesRun(i) = objSample.HasData
            datacount = IIf(bSamplesRun(i), datacount + 1, datacount)
        Next

        GetSamplesRun = datacount
    End Function

    ''' <summary>
    ''' Works like GetImages: the caller's elements are copied and bExcludeMarker is added at the
    ''' end. An unmatched table type or an error leaves the result at its default, False.
    ''' </summary>
    Function GetTables(ByVal eTableType As Interop.AgtReportManager.enumUIComponentTableType, ByRef objVarTableArray As System.Array, Optional ByRef bExcludeMarker As Boolean = False) As Boolean Implements Interop.AgtReportManager._IAgtReporterCallBack.GetTables
        On Error GoTo GetTablesErr

        Dim arrEventIds As System.Array
        Dim arrArgs As System.Array
        Dim vntArgValues() As Object
        Dim intIndex As Short

        arrEventIds = CreateOneBasedArray(GetType(Integer), 1)
        arrArgs = CreateOneBasedArray(GetType(Object), 1)

        arrEventIds(1) = modAppConstants.AgtVespucciEventTypes.eUIFW_EVENT_GET_TABLE_FOR_PRINT

        ReDim vntArgValues(UBound(objVarTableArray) + 1)
        For intIndex = 0 To UBound(objVarTableArray)
            vntArgValues(intIndex) = objVarTableArray(intIndex)
        Next
        vntArgValues(intIndex) = bExcludeMarker
        arrArgs(1) = VB6.CopyArray(vntArgValues)

        Select Case eTableType
            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportChipSummaryTable
                mifcAgtUIContainer.InvokeUIComp("agtuicompchipsummary.agtchipsummary", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportAssayPropertiesTable
                mifcAgtUIContainer.InvokeUIComp("agtuicompassayprop.agtassayproperties", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportOutRangeMarkerTable
                mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportHistogramTable
                mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", arrEventIds, arrArgs)

            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportEPGPeakTable
                mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", arrEventIds, arrArgs)

            ' The three logbook table types share one component. The slot that held bExcludeMarker
            ' is overwritten with the table type so the component can tell which logbook is
            ' wanted.
            Case Interop.AgtReportManager.enumUIComponentTableType.eAgtReportChipLogbookTable, _
                 Interop.AgtReportManager.enumUIComponentTableType.eAgtReportAssayLogbookTable, _
                 Interop.AgtReportManager.enumUIComponentTableType.eAgtReportMachineLogbookTable
                vntArgValues(intIndex) = eTableType
                ' The array is copied again because the earlier copy in arrArgs(1) does not
                ' contain the overwritten slot.
                arrArgs(1) = VB6.CopyArray(vntArgValues)
                mifcAgtUIContainer.InvokeUIComp("agtuicomplogbook.agtlogbook", arrEventIds, arrArgs)

            Case Else
                Exit Function
        End Select

        GetTables = True
        Exit Function

GetTablesErr:
    End Function

    ''' <summary>
    ''' Reads a value by access string from the data container. Doubles and singles are turned into
    ''' text; other types are returned as they are. Any error returns Nothing.
    ''' </summary>
    Function GetValue(ByVal strAccessString As String) As Object Implements Interop.AgtReportManager._IAgtReporterCallBack.GetValue
        On Error GoTo GetValueErr

        Dim varAccessValue As Object
        varAccessValue = GetValueUsingAccessString(mdc, strAccessString)

        If VarType(varAccessValue) = vbDouble Or VarType(varAccessValue) = vbSingle Then
            ' A numeric -1 is shown as "-". Any other number is rounded to two decimals, for
            ' example 3.456 becomes "3.46".
            If CSng(varAccessValue) = -1 Then
                varAccessValue = "-"
            Else
                varAccessValue = VB6.Format((varAccessValue), "0.00")
            End If
        End If
        GetValue = varAccessValue
        Exit Function

GetValueErr:
    End Function

    ''' <summary>
    ''' Takes the container as a parameter and not from a field, so it can be Shared.
    ''' </summary>
    Private Shared Function GetValueUsingAccessString(ByRef dc As Interop.AgtDataContainer.IAgtVespucciDC, ByVal strAccessString As String) As Object
        GetValueUsingAccessString = dc.AgtDataAccess.Get(strAccessString)
    End Function

    ''' <summary>
    ''' Each call sets Max before Value, so Value is checked against the new range. When Value
    ''' reaches Max, the bar is reset to 0 and the status text is cleared.
    ''' </summary>
    Sub ProgressTask(ByVal Value As Integer, ByVal Max As Integer) Implements Interop.AgtReportManager._IAgtReporterCallBack.ProgressTask
        Try
            ' Add Progress bar events 
            With mifcAgtUIFWInteraction
                .StatusBar.Text = "Printing Report.."
                .ProgressBar.Max = Max
                .ProgressBar.Value = Value
                If Value = Max Then
                    .ProgressBar.Value = 0
                    .StatusBar.Text = ""
                End If
            End With
            ' Handles pending window messages so the status and progress bars repaint during a
            ' long print.
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            ' Exceptions are only traced, so a progress-bar failure does not stop the report.
            Codesite.TraceWarning(ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Builds one comma-separated flag per sample of the first chip's first file. A sample gets "1"
    ''' only if its first smear setpoint applies; a sample with no smear setpoint gets "0". For
    ''' example, three samples where only the first applies give "1,0,0".
    ''' </summary>
    Private Function GetSmearSpecifiedSampleString() As String
        Dim objSample As Interop.AgtDataContainer.ISample
        Dim samples As Interop.AgtDataContainer.ISamples
        Dim objParameters As Interop.AgtDataContainer.IDAMSmearAnalysis_Channel
        Dim strSmear As String

        strSmear = ""
        samples = mdc.Chipset.Chips.First.Files.First.Samples
        For Each objSample In samples
            If objSample.DASampleSetpoints.DAMSmearAnalysis.Count > 0 Then
                objParameters = objSample.DASampleSetpoints.DAMSmearAnalysis.First
                If objParameters.Apply() = True Then
                    strSmear = strSmear & "1"
                Else
                    strSmear = strSmear & "0"
                End If
            Else
                strSmear = strSmear & "0"
            End If
            strSmear = strSmear & ","
        Next
        ' Removes the trailing comma. With no samples the string stays empty and is left
        ' unchanged.
        If Len(strSmear) > 0 Then
            strSmear = Mid(strSmear, 1, Len(strSmear) - 1)
        End If
        GetSmearSpecifiedSampleString = strSmear
    End Function

    ''' <summary>
    ''' Cellular (TYPE_CA) chips always get 3 tables. Molecular (TYPE_MO) chips get 2 plus 1 each for an applied integrator,
    ''' Savitzky-Golay and fragment setpoint, plus 2 when an HDL setpoint exists, giving 2 to 7.
    ''' For example, an applied integrator with HDL present gives 2 + 1 + 2 = 5. Any other chip
    ''' type gives 0.
    ''' </summary>
    Private Function GetNoOfTablesForAssayDetails() As Integer
        Dim iNoOfTables As Integer
        Dim fvalid As Boolean
        Dim ParamHDLRegionDetection As Interop.AgtDataContainer.IDAMHDLRegionDetection
        Dim ParamIntegrator As Interop.AgtDataContainer.IDAMIntegrator
        Dim ParamIntegrator2 As Interop.AgtDataContainer.IDAMIntegrator2
        Dim ParamIntegratorSelected As Object
        Dim ParamSavitzkyGolay As Interop.AgtDataContainer.IDAMSavitzkyGolay
        Dim iCount As Integer
        Dim ParamFragment As Interop.AgtDataContainer.IDAMFragment

        Dim arg As Object = Nothing
        ParamIntegratorSelected = Nothing
        If mdc.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_CA Then
            iNoOfTables = 3 'For AT8 analysis, NoOfTables = 3
        Else
            If mdc.Chipset.Type = Interop.AgtDataContainer.TypeConstants.TYPE_MO Then

                iCount = 2

                'If Integrator Setpoint was selected ,add 1 to table count.
                fvalid = False
                ' DAMIntegrator2 takes priority. DAMIntegrator is checked only when DAMIntegrator2
                ' is empty, not when it is present but not applied.
                ParamIntegrator2 = mdc.Chipset.Chips.First().AssayBody.DASampleSetpoints.DAMIntegrator2
                If ParamIntegrator2.Count <> 0 Then
                    fvalid = ParamIntegrator2.First.Apply(arg)
                    If fvalid = True Then
                        ParamIntegratorSelected = ParamIntegrator2.First
                    End If
                Else
                    ParamIntegrator = mdc.Chipset.Chips.First().AssayBody.DASampleSetpoints.DAMIntegrator
                    If ParamIntegrator.Count <> 0 Then
                        fvalid = ParamIntegrator.First.Apply(arg)
                        If fvalid = True Then
                            ParamIntegratorSelected = ParamIntegrator.First
                        End If
                    End If
                End If
                ' At most one is added for the two integrator kinds together, because both only
                ' set the same selection variable.
                If ParamIntegratorSelected IsNot Nothing Then
                    iCount += 1
                End If

                'If Savitzky Golay Setpoint was selected ,add 1 to table count. 
                fvalid = False
                ParamSavitzkyGolay = mdc.Chipset.Chips.First().AssayBody.DASampleSetpoints.DAMSavitzkyGolay
                If ParamSavitzkyGolay.Count <> 0 Then
                    fvalid = ParamSavitzkyGolay.First.Apply(arg)
                    If fvalid = True Then
                        iCount += 1
                    End If
                End If

                'If Fragment Setpoint was selected ,add 1 to table count. 
                fvalid = False
                ParamFragment = mdc.Chipset.Chips.First().AssayBody.DASampleSetpoints.DAMFragment
                If ParamFragment.Count <> 0 Then
                    fvalid = ParamFragment.First.Apply(arg)
                    If fvalid = True Then
                        iCount += 1
                    End If
                End If

                'incase of AT3, Add 2 for detail tables as there are 2 HDL analysis tables. 
                ParamHDLRegionDetection = mdc.Chipset.Chips.First().AssayBody.DASampleSetpoints.DAMHDLRegionDetection
                ' Here presence alone counts; unlike the other setpoints, Apply is not checked.
                If ParamHDLRegionDetection.Count <> 0 Then
                    iCount += 2
                End If
                iNoOfTables = iCount
            End If
        End If
        GetNoOfTablesForAssayDetails = iNoOfTables
    End Function

    ''' <summary>
    ''' Creates a one-dimensional array whose lower bound is 1. For example, length 1 gives a single
    ''' element at index 1, which matches the index used by GetImages and GetTables. The bound
    ''' arrays are created as Integer arrays, so they can be cast to Integer().
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As Type, ByVal length As Integer) As System.Array
        Dim lowBounds As System.Array = System.Array.CreateInstance(GetType(Integer), 1)
        lowBounds(0) = 1
        Dim lenBounds As System.Array = System.Array.CreateInstance(GetType(Integer), 1)
        lenBounds(0) = length
        Return System.Array.CreateInstance(type, CType(lenBounds, Integer()), CType(lowBounds, Integer()))
    End Function
End Class
