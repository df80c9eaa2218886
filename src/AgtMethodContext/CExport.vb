' Implements the export engine's callback interface. It routes the engine's log messages to the
' application log, mirrors export progress on the status and progress bars, and turns requested
' images into calls on chart UI components. Init must run before any callback, because every
' callback uses the objects it stores. SaveImages walks the image list, groups runs of equal image
' type and hands each group to the component for that type. It pairs an electropherogram run with
' a directly following fluorogram run. The UI is locked for the whole walk and unlocked on both
' the normal and the error exit.
Option Explicit On
Imports Microsoft.VisualBasic.Compatibility
Imports Interop.AgtUIFramework
Imports Interop.AgtCellularExport
Imports Interop.SystemDataAccess

Friend Class CExport
    Implements Interop.AgtCellularExport.IAgtExportCallback
    '********************************************************
    'Variables
    '********************************************************
    Private mdc As Interop.AgtDataContainer.IAgtVespucciDC
    
    Private mifcAgtUIContainer As IAgtUIContainer
    Private mifcAgtAppContext As IAgtAppContext
    Private mifcAgtUIFWInteraction As IAgtUIFWInteraction
    Private mifcAgtLogObject As Interop.AgtLogObject.IEventLog
    
    '********************************************************
    'Public Functions
    '********************************************************
    Public Function Init(ByVal dc As Interop.AgtDataContainer.IAgtVespucciDC, ByVal ifcAgtUIContainer As IAgtUIContainer, ByVal ifcAgtAppContext As IAgtAppContext, ByVal ifcAgtUIFWInteraction As IAgtUIFWInteraction) As Object
        ' Init always returns Nothing, so callers learn nothing from the result.
        Init = Nothing
        mdc = dc
        mifcAgtUIContainer = ifcAgtUIContainer
        mifcAgtAppContext = ifcAgtAppContext
        ' The log object is taken from the app context here, so the context must be non-null and
        ' later LogEvent calls use this captured reference.
        mifcAgtLogObject = mifcAgtAppContext.Log
        mifcAgtUIFWInteraction = ifcAgtUIFWInteraction
    End Function
    
    
    Private Sub IAgtExportCallback_LogEvent(ByVal strDescription As String, Optional ByVal intLogType As Short = 0) Implements Interop.AgtCellularExport.IAgtExportCallback.LogEvent
        ' Type 0 writes to both logbooks, passing the chipset's logbook. Type 1 writes only to the
        ' system logbook, with no chipset logbook. Type 2 writes only to the run log, and any
        ' other value logs nothing.
        If intLogType = 0 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Export", EventType.EventType_Information, Source.advExport, Category.advNotification, SubCategory.None, mdc.Chipset.LogBook, Interop.AgtLogObject.LogBook.LOGBOOK_Both)
        ElseIf intLogType = 1 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Export", EventType.EventType_Information, Source.advExport, Category.advNotification, SubCategory.None, Nothing, Interop.AgtLogObject.LogBook.SystemLogBook)
        ElseIf intLogType = 2 Then
            mifcAgtLogObject.AddLogItem(strDescription, 0, 0, "Export", EventType.EventType_Information, Source.advExport, Category.advNotification, SubCategory.None, mdc.Chipset.LogBook, Interop.AgtLogObject.LogBook.LOGBOOK_Run_Log)
        End If
    End Sub
    
    Private Sub IAgtExportCallback_ProgressTask(ByVal Value As Integer, ByVal max As Integer) Implements Interop.AgtCellularExport.IAgtExportCallback.ProgressTask
        With mifcAgtUIFWInteraction
            .StatusBar.Text = "Exporting Data .."
            .ProgressBar.Max = max
            .ProgressBar.Value = Value
            ' On the final step, when Value equals max, the bar returns to 0 and the status text
            ' is cleared, so a finished export leaves no leftover progress.
            If Value = max Then
                .ProgressBar.Value = 0
                .StatusBar.Text = ""
            End If
        End With
        ' Lets the UI repaint and handle pending messages between progress reports.
        Application.DoEvents()
    End Sub
    
    Private Sub IAgtExportCallback_SaveImages(ByRef typImgStruct As System.Array) Implements Interop.AgtCellularExport.IAgtExportCallback.SaveImages
        Dim vntArgs() As Object
        Dim typInput() As ExportImageStructure
        Dim aryEntityID As System.Array
        Dim aryEventArgs As System.Array
        Dim lngImgCnt As Integer
        Dim lngCntTmp As Integer
        Dim i As Integer

        ' Any error jumps to the handler, which only unlocks the UI, so images not yet sent are
        ' skipped.
        On Error GoTo NoImageCreated

        ' The UI stays locked from here until one of the two unlock calls at the end.
        mifcAgtAppContext.Update(0, AgtVespucciEventTypes.eUIFW_EVENT_LOCKUI_FOR_EXPORT_PRINT)

        ' Both arrays have a single slot at index 1. The entity slot always holds the
        ' export-images event, and the args slot is refilled before each invoke.
        aryEntityID = CreateOneBasedArray(GetType(System.Int32), 1)
        aryEventArgs = CreateOneBasedArray(GetType(System.Object), 1)
        ' lngImgCnt is the next free slot in vntArgs while a group spans several runs; lngCntTmp
        ' counts the images of the current run held in typInput.
        lngImgCnt = 0
        aryEntityID(1) = AgtVespucciEventTypes.eUIFW_EVENT_EXPORT_IMAGES
        lngCntTmp = 0
        ' Assumes zero-based input; an empty array has UBound -1, so nothing is sent but the UI is
        ' still unlocked. A run ends at the last element or where the next element's type differs,
        ' and only then is it packed and usually sent.
        For i = 0 To UBound(typImgStruct)
            ReDim Preserve typInput(lngCntTmp)
            typInput(lngCntTmp) = typImgStruct(i)
            lngCntTmp = lngCntTmp + 1
            If i = UBound(typImgStruct) Then
                ' In the last run, a lone fluorogram run goes to slot 1 with slot 0 empty. After a
                ' held electropherogram run (lngImgCnt 1), the fluorogram run is appended at slot
                ' 1 instead, so the pair is sent together.
                If typInput(0).eImageType = enumExportImageType.eExportImageFluorogram Then
                    If lngImgCnt < 1 Then
                        ReDim vntArgs(1)
                        vntArgs(0) = Nothing
                        vntArgs(1) = VB6.CopyArray(typInput)
                    Else
                        ReDim Preserve vntArgs(lngImgCnt)
                        vntArgs(lngImgCnt) = VB6.CopyArray(typInput)
                    End If
                ElseIf typInput(0).eImageType = enumExportImageType.eExportImageElectropherogram Then
                    'Electros must be paired with fluoros
                    ReDim vntArgs(1)
                    ' A trailing electropherogram run has no fluorogram after it, so it is sent
                    ' with slot 1 empty.
                    vntArgs(0) = VB6.CopyArray(typInput)
                    vntArgs(1) = Nothing
                Else
                    ' Other types take slot lngImgCnt, which is 0 after every earlier send.
                    ReDim Preserve vntArgs(lngImgCnt)
                    vntArgs(lngImgCnt) = VB6.CopyArray(typInput)
                End If
                ' The final run is always sent; fluorograms and electropherograms share one
                ' component.
                aryEventArgs(1) = VB6.CopyArray(vntArgs)
                Select Case typInput(0).eImageType
                    Case enumExportImageType.eExportImageDotplot
                        mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                    Case enumExportImageType.eExportImageHistogram
                        mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                    Case enumExportImageType.eExportImageGel
                        mifcAgtUIContainer.InvokeUIComp("agtuicompgelcontrol.agtuicompgel", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                    Case enumExportImageType.eExportImageElectropherogram
                        mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                    Case enumExportImageType.eExportImageFluorogram
                        mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                End Select
            ElseIf typImgStruct(i).eImageType <> typImgStruct(i + 1).eImageType Then
                'Take matching images and collect until a different type is found (could be 1 or many). If 1, invoke it,
                'else continue to collect until all of that img type are together and invoke it
                If typInput(0).eImageType = enumExportImageType.eExportImageFluorogram Then
                    'Fluorograms must be paired with electrograms
                    If lngImgCnt < 1 Then
                        ' A fluorogram run with no held electropherogram run goes alone into slot
                        ' 1.
                        ReDim vntArgs(1)
                        vntArgs(0) = Nothing
                        vntArgs(1) = VB6.CopyArray(typInput)
                    Else
                        ReDim Preserve vntArgs(lngImgCnt)
                        vntArgs(lngImgCnt) = VB6.CopyArray(typInput)
                        lngImgCnt = lngImgCnt + 1
                    End If
                ElseIf typInput(0).eImageType = enumExportImageType.eExportImageElectropherogram Then
                    ' For the types E, E, F: at i=1 the next type is F, so the E run is stored at
                    ' slot 0, lngImgCnt becomes 1 and nothing is sent. At i=2 the end branch
                    ' appends the F run at slot 1 and sends both.
                    If typImgStruct(i + 1).eImageType <> enumExportImageType.eExportImageFluorogram Then
                        'Electros must be paired with fluoros
                        ReDim vntArgs(1)
                        vntArgs(0) = VB6.CopyArray(typInput)
                        vntArgs(1) = Nothing
                    Else
                        ReDim Preserve vntArgs(lngImgCnt)
                        vntArgs(lngImgCnt) = VB6.CopyArray(typInput)
                        lngImgCnt = lngImgCnt + 1
                    End If
                Else
                    ReDim Preserve vntArgs(lngImgCnt)
                    vntArgs(lngImgCnt) = VB6.CopyArray(typInput)
                    lngImgCnt = lngImgCnt + 1
                End If
                Select Case typInput(0).eImageType
                    Case enumExportImageType.eExportImageDotplot
                        aryEventArgs(1) = VB6.CopyArray(vntArgs)
                        mifcAgtUIContainer.InvokeUIComp("agtuicompdotplot.agtdotplot", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                        ' After each send, the slot counter and the args array are reset for the
                        ' next group.
                        lngImgCnt = 0
                        ReDim vntArgs(lngImgCnt)
                    Case enumExportImageType.eExportImageHistogram
                        aryEventArgs(1) = VB6.CopyArray(vntArgs)
                        mifcAgtUIContainer.InvokeUIComp("agtuicomphistogram.agthistogram", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                        lngImgCnt = 0
                        ReDim vntArgs(lngImgCnt)
                    Case enumExportImageType.eExportImageGel
                        aryEventArgs(1) = VB6.CopyArray(vntArgs)
                        mifcAgtUIContainer.InvokeUIComp("agtuicompgelcontrol.agtuicompgel", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                        lngImgCnt = 0
                        ReDim vntArgs(lngImgCnt)
                    Case enumExportImageType.eExportImageElectropherogram
                        ' An electropherogram run followed by a fluorogram is held back with
                        ' vntArgs and lngImgCnt kept, so the pair goes out when the fluorogram run
                        ' ends.
                        If typImgStruct(i + 1).eImageType <> enumExportImageType.eExportImageFluorogram Then
                            aryEventArgs(1) = VB6.CopyArray(vntArgs)
                            mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                            lngImgCnt = 0
                            ReDim vntArgs(lngImgCnt)
                        End If
                    Case enumExportImageType.eExportImageFluorogram
                        aryEventArgs(1) = VB6.CopyArray(vntArgs)
                        mifcAgtUIContainer.InvokeUIComp("agtuicompelectropherogram.agtuicompepg", aryEntityID, aryEventArgs, AgtUIContainerTypes.eAgtProcessContainer)
                        lngImgCnt = 0
                        ReDim vntArgs(lngImgCnt)
                End Select
                ' typInput is cleared after every run, including a held electropherogram run,
                ' which then survives only inside vntArgs.
                lngCntTmp = 0
                ReDim typInput(lngCntTmp)
            End If
        Next i

        ' Normal-path unlock that matches the lock taken before the loop.
        mifcAgtAppContext.Update(0, AgtVespucciEventTypes.eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT)
        Exit Sub

NoImageCreated:
    
        mifcAgtAppContext.Update(0, AgtVespucciEventTypes.eUIFW_EVENT_UNLOCKUI_FOR_EXPORT_PRINT)

    End Sub


    ''' <summary>
    ''' Builds a one-dimensional array of the given element type whose indexes start at 1, from a
    ''' lengths array and a lower-bounds array. For example, length 3 gives indexes 1 to 3, and
    ''' length 1 leaves index 1 as the only slot.
    ''' </summary>
    Private Shared Function CreateOneBasedArray(ByVal type As System.Type, ByVal length As Integer) As System.Array
        
        'Create and set bounds on bounds array
        '********************************************************
        Dim aryLower As System.Array
        Dim typLength As System.Array
        
        aryLower = Array.CreateInstance(GetType(Integer), 1)
        aryLower(0) = 1
        typLength = Array.CreateInstance(GetType(Integer), 1)
        typLength(0) = length
    
        CreateOneBasedArray = Array.CreateInstance(type, typLength, aryLower)
        
    End Function
End Class
