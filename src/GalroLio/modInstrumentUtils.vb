''' <summary>
''' Looks up details about a connected instrument through the data acquisition server, fills a graph
''' with signals, and reads a default instrument name from the registry. GetInstrumentType and
''' GetCartridgeType both reach GetDetails by casting the InstrumentControl to IDAQInstrumentState,
''' passing the connection handle hConn. GetInstrumentType maps the returned model string to an
''' INSTRUMENT_TYPE member. GetCartridgeType matches the module description against comma-separated
''' lists read from the registry. PopulateGraphFromSignals pads shorter signals so that each series
''' after the first is added with the longest point count seen so far. The members share no state
''' beyond the constants.
''' </summary>
Module modInstrumentUtils

    ''' <summary>
    ''' Each constant is compared for exact equality with the InstrumentModel value that GetDetails
    ''' returns. The constant's letter, not its string, picks the enum member: CLASSG holds a G2938
    ''' string but maps to INSTRUMENT_CLASS_G.
    ''' </summary>
    Private Const INSTRUMENT_CLASSA_STR As String = "G2938A"
    Private Const INSTRUMENT_CLASSB_STR As String = "G2938B"
    Private Const INSTRUMENT_CLASSC_STR As String = "G2938C"
    Private Const INSTRUMENT_CLASSD_STR As String = "G2939A"
    Private Const INSTRUMENT_CLASSE_STR As String = "G2970A"
    Private Const INSTRUMENT_CLASSF_STR As String = "G2990B"
    Private Const INSTRUMENT_CLASSG_STR As String = "G2938D"
    Private Const INSTRUMENT_CLASSH_STR As String = "G2939B"

    Public Enum CARTRIDGE_TYPE
        DEMO_MODE = 0
        UNKNOWN_CARTRIDGE = 1
        PRESSURE_CARTRIDGE = 2
        ELECTRODE_CARTRIDGE = 3
    End Enum

    ''' <summary>
    ''' INSTRUMENT_CLASS_UNKNOWN (0) is returned both when there is no control object and when no
    ''' model string matches.
    ''' </summary>
    Public Enum INSTRUMENT_TYPE
        INSTRUMENT_CLASS_UNKNOWN = 0
        INSTRUMENT_CLASS_A = 1
        INSTRUMENT_CLASS_B = 2
        INSTRUMENT_CLASS_C = 3
        INSTRUMENT_CLASS_D = 4
        INSTRUMENT_CLASS_E = 5
        INSTRUMENT_CLASS_F = 6
        INSTRUMENT_CLASS_G = 7
        INSTRUMENT_CLASS_H = 8
    End Enum

    ''' <summary>
    ''' Only the model out-value from GetDetails is used; the container, card, module, serial number
    ''' and name outputs are discarded. There is no error handler here, so a failure inside
    ''' GetDetails reaches the caller.
    ''' </summary>
    Public Function GetInstrumentType(ByVal hConn As Integer, _
                                        ByVal clsDAQ As DataAcqServer.InstrumentControl) _
                                        As INSTRUMENT_TYPE

        ' The result is preset so that the early exit below returns UNKNOWN.
        GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_UNKNOWN

        If clsDAQ Is Nothing Then
            Exit Function
        End If

        Dim ifcDAQInstrumentState As DataAcqServer.IDAQInstrumentState
        Dim ContianerName As String = ""
        Dim CardName As String = ""
        Dim strVESAModule As String = ""
        Dim SerialNumber As String = ""
        Dim InstrumentClass As String = ""
        Dim Name As String = ""
        Dim InstrumentModel As String = ""

        ifcDAQInstrumentState = clsDAQ
        ' The arguments must stay in this order, with Name before InstrumentModel; the local
        ' InstrumentClass is never passed.
        ifcDAQInstrumentState.GetDetails(hConn, ContianerName, CardName, strVESAModule, _
                                         SerialNumber, Name, InstrumentModel)

        ' For example, "G2939B" falls through every branch to the H branch, while an empty or
        ' unlisted model ends in UNKNOWN.
        If InstrumentModel = INSTRUMENT_CLASSA_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_A
        ElseIf InstrumentModel = INSTRUMENT_CLASSB_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_B
        ElseIf InstrumentModel = INSTRUMENT_CLASSC_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_C
        ElseIf InstrumentModel = INSTRUMENT_CLASSD_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_D
        ElseIf InstrumentModel = INSTRUMENT_CLASSE_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_E
        ElseIf InstrumentModel = INSTRUMENT_CLASSF_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_F
        ElseIf InstrumentModel = INSTRUMENT_CLASSG_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_G
        ElseIf InstrumentModel = INSTRUMENT_CLASSH_STR Then
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_H
        Else
            GetInstrumentType = INSTRUMENT_TYPE.INSTRUMENT_CLASS_UNKNOWN
        End If


    End Function

    ''' <summary>
    ''' The VESA module description is checked against the molecular list first and then the
    ''' cellular list, and the first substring match wins. A module that matches both lists is
    ''' therefore reported as ELECTRODE_CARTRIDGE. An empty module description, or no match, leaves
    ''' UNKNOWN_CARTRIDGE.
    ''' </summary>
    Public Function GetCartridgeType(ByVal hConn As Integer, _
                                        ByVal clsDAQ As DataAcqServer.InstrumentControl, _
                                        ByVal clsRegistry As AgtRegAccess.CRegAccess) _
                                        As CARTRIDGE_TYPE

        ' Any runtime error is logged and then re-raised to the caller by the handler at PROC_ERR.
        On Error GoTo PROC_ERR

        Dim ifcDAQInstrumentState As DataAcqServer.IDAQInstrumentState
        Dim ContianerName As String = ""
        Dim CardName As String = ""
        Dim strVESAModule As String = ""
        Dim SerialNumber As String = ""
        Dim InstrumentClass As String = ""
        Dim Name As String = ""
        Dim InstrumentModel As String = ""
        Dim odcfModuleFound As Boolean
        Dim lngCount As Integer
        Dim astrClamShellDesc() As String
        Dim ClamShells As Object
        Dim arrlength As Integer
        Dim index As Integer


        GetCartridgeType = CARTRIDGE_TYPE.UNKNOWN_CARTRIDGE

        If clsDAQ Is Nothing Then
            Exit Function
        End If

        ifcDAQInstrumentState = clsDAQ
        ifcDAQInstrumentState.GetDetails(hConn, ContianerName, CardName, strVESAModule, _
                                         SerialNumber, Name, InstrumentModel)

        ' An empty module description skips both registry lookups.
        If Len(strVESAModule) <> 0 Then
            clsRegistry.GetValue("MolecluarClamShells", ClamShells)
            ' The registry value is split on commas into description fragments, without trimming.
            astrClamShellDesc = Split(ClamShells, ",")
            For lngCount = 0 To UBound(astrClamShellDesc)
                ' With vbTextCompare, the fragment may appear anywhere in the description and case
                ' is ignored. For example, the fragment "ab" matches the module "xxAByy", because
                ' InStr returns 3.
                If InStr(1, strVESAModule, astrClamShellDesc(lngCount), vbTextCompare) > 0 Then
                    odcfModuleFound = True
                    GetCartridgeType = CARTRIDGE_TYPE.ELECTRODE_CARTRIDGE
                    Exit For
                End If
            Next
            '
            ' didn't find it in the molecular list
            ' check within the CELLULAR list
            '
            If Not (odcfModuleFound) Then
                ' This second pass runs only when no molecular fragment matched, and its match
                ' yields a pressure cartridge.
                clsRegistry.GetValue("CellularClamShells", ClamShells)
                astrClamShellDesc = Split(ClamShells, ",")
                For lngCount = 0 To UBound(astrClamShellDesc)
                    If InStr(1, strVESAModule, astrClamShellDesc(lngCount), vbTextCompare) > 0 Then
                        odcfModuleFound = True
                        GetCartridgeType = CARTRIDGE_TYPE.PRESSURE_CARTRIDGE
                        Exit For
                    End If
                Next
            End If
        End If

PROC_EXIT:
        Exit Function
PROC_ERR:
        ' The error keeps its original number, source and description when re-raised.
        Codesite.TraceError("Error " & CStr(Err.Number) & " (" & Err.Description & ") in procedure GetCartridgeType of Module modInstrumentUtils")
        Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume PROC_EXIT
    End Function

    ''' <summary>
    ''' The graph is reset first, so a Nothing or empty signal collection leaves an empty graph.
    ''' Each signal becomes one line series, labelled with NiceName and drawn in SignalColor. Its x
    ''' values are built from XStart and XStep. lngMaxNumPoints tracks the longest series so far.
    ''' Example: a 5-point signal followed by a 3-point one gives two AddData calls of 5 points, and
    ''' the second is padded at indices 3–4 with the graph's null X/Y values. Series added earlier
    ''' are not revisited when a later one is longer.
    ''' </summary>
    Public Sub PopulateGraphFromSignals(ByVal ifcGraph As AgtGraphInterface.IAgtGraph, _
                                        ByVal ifcSignals As AgtDiagDCCont.ISignals, _
                                        ByVal strTitle As String, _
                                        ByVal strXLabel As String, _
                                        ByVal strYLabel As String)

        On Error GoTo Proc_Err

        Dim lngSignalIndex As Integer
        Dim i As Integer
        Dim lngIndex As Integer
        Dim lngMaxNumPoints As Integer
        Dim lngNumToRemove As Integer
        Dim ifcSignal As AgtDiagDCCont.ISignal
        Dim sglXStart As Single
        Dim sglXStep As Single
        Dim sgOverlayTimes() As Single
        Dim sgOverlayData() As Single
        Dim sgOverlayTimesForPlot() As Single
        Dim sgRetOverlayData() As Single

        ' reset graph
        ifcGraph.Reset()

        ' check that we've something to plot
        If ifcSignals Is Nothing Then Exit Sub
        If ifcSignals.Count = 0 Then Exit Sub
        ifcSignal = ifcSignals.First()

        With ifcGraph
            ' set properties depending on data type
            .Plot.PlotMethod = AgtGraphInterface.AGT_GRAPH_PLOT_METHOD.AGT_GRAPH_LINE_PLOT
            .Title = strTitle
            .XAxisLabel = strXLabel
            .YAxisLabel = strYLabel
            .AutoScaleX = True
            .AutoScaleY = True
            .XAxisLinear = True
            .YAxisLinear = True
        End With

        lngMaxNumPoints = 0
        lngSignalIndex = 0

        For Each ifcSignal In ifcSignals
            Dim arrSignalData As Object
            Dim arrTimesSignalData As Object

            ReDim sgOverlayTimesForPlot(0)

            sgOverlayData = ifcSignal.SignalData()
            sglXStart = ifcSignal.XStart()
            sglXStep = ifcSignal.XStep()

            ' Signals with no data points add no series.
            If UBound(sgOverlayData) <> -1 Then
                ReDim sgOverlayTimes(UBound(sgOverlayData))

                ' create time vector for the returned overlay data
                For lngIndex = 0 To UBound(sgOverlayData)
                    ' Example: XStart 0.5 and XStep 0.1 give x values 0.5, 0.6 and 0.7 for indices
                    ' 0 to 2.
                    sgOverlayTimes(lngIndex) = sglXStart + (lngIndex * sglXStep)
                Next lngIndex

                ' see if we need to add points to some records
                If UBound(sgOverlayData) > (lngMaxNumPoints - 1) Then
                    lngMaxNumPoints = UBound(sgOverlayData) + 1
                Else
                    ' i keeps the last real index so that padding starts one past it. An
                    ' equal-length signal runs zero padding iterations.
                    i = UBound(sgOverlayTimes)
                    ReDim Preserve sgOverlayTimes(lngMaxNumPoints - 1)
                    ReDim Preserve sgOverlayData(lngMaxNumPoints - 1)
                    For i = i + 1 To (lngMaxNumPoints - 1)
                        sgOverlayTimes(i) = ifcGraph.Handle.NullDataValueX
                        sgOverlayData(i) = ifcGraph.Handle.NullDataValueY
                    Next
                End If

                ' Add signal data to the graph - only if we have data to add
                If UBound(sgOverlayData) <> -1 Then
                    ' The count passed here always equals the array length, either after padding
                    ' or because the maximum was just raised to it.
                    ifcGraph.Plot.AddData(lngMaxNumPoints, sgOverlayTimes, sgOverlayData, ifcSignal.NiceName(), ifcSignal.SignalColor())
                End If

                ReDim sgOverlayData(lngMaxNumPoints - 1)

            End If

            ' Both arrays are emptied so nothing carries over to the next signal.
            ReDim Preserve sgOverlayTimes(-1)
            ReDim Preserve sgOverlayData(-1)
        Next ifcSignal

PROC_EXIT:
        Exit Sub

Proc_Err:
        ' The error is logged with its number and description, then re-raised unchanged.
        Codesite.TraceError("Error " & CStr(Err.Number) & " (" & Err.Description & ") in procedure PopulateGraphFromSignals of Module modInstrumentUtils")
        Err.Raise(Err.Number, Err.Source, Err.Description)
        Resume PROC_EXIT
    End Sub

    ''' <summary>
    ''' Returns the registry InstrumentName value when GetValue reports success. Otherwise it traces
    ''' a warning and keeps the fixed default set below.
    ''' </summary>
    Public Function GetDefaultInstrumentNameFromRegistry(ByRef RegAccess As AgtRegAccess.CRegAccess) As String
        Dim varValue As Object
        varValue = Nothing

        ' The default is preset so that the failure branch needs no assignment.
        GetDefaultInstrumentNameFromRegistry = "Bioanalyzer"

        If RegAccess.GetValue("InstrumentName", varValue) = False Then
            Codesite.TraceWarning("Failed to get InstrumentName from Registry")
        Else
            GetDefaultInstrumentNameFromRegistry = varValue
        End If
    End Function


End Module
