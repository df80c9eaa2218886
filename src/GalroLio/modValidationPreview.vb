' Fills in a validation-preview XML template and returns it as text. GetValidationPreview reads
' pass/fail states from the result tree by path keys and keeps them briefly in a PropertyBag. It
' loads the template, can attach the data container's version info through SaveVersionInfo, and
' writes four summary rows. When an instrument is set, it also fills the instrument, cartridge and
' test-chip tables, using GetEnumString for chip types. Finally it appends the licensed modules
' and returns the serialized document.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Module modValidationPreview
	
	''' <summary>
	''' The template must already hold the summary rows and instrument/cartridge cells addressed
	''' below, because each selectSingleNode result is used without a null check. The only exception
	''' is the ModuleList element. The tree is searched by string path keys built from the file ID,
	''' and the function returns Nothing only when the template XML does not parse.
	''' </summary>
	Function GetValidationPreview(ByVal clsValidFileInfo As CValidFileInfo, ByVal strXMLValidationPreview As String, ByVal m_tvNodes As DevExpress.XtraTreeList.TreeList, ByVal blnSaveVersionInfo As Boolean, ByVal strDefaultInstrumentName As String) As String
		
		Dim strXML As String
		Dim xmlModule As Interop.msxml4.IXMLDOMNode
		Dim ifcDC As Interop.AgtDiagDCCont.AgtVespucciDiagDC
		Dim strPC As String
		Dim nIndex As Integer
		Dim xmlTestChipsAttr As Interop.msxml4.IXMLDOMAttribute
		Dim hwTestChip As Interop.AgtDiagDCCont.IHWTestChip
		Dim xmlModuleListEdit As Interop.msxml4.IXMLDOMNode
		Dim xmlModuleList As Interop.msxml4.IXMLDOMNode
		Dim xmlTestChipsTable As Interop.msxml4.IXMLDOMNode
		Dim xmlTestChipsRow As Interop.msxml4.IXMLDOMNode
		Dim xmlTestChipsCell As Interop.msxml4.IXMLDOMNode
		Dim xmlCell As Interop.msxml4.IXMLDOMNode
		Dim pb As VBRUN.PropertyBag
		
		' The four qualification results are written here under fixed names and read back later,
		' when the summary table cells are filled.
		pb = New VBRUN.PropertyBag
		
		'----- OVERALL VALIDATION -----
		'Root/<Run ID>
		Dim rootNode As String = "Root/" & clsValidFileInfo.FileID
		
		' When no node for the run exists, GetNodeState is still called with Nothing, so the
		' overall result is always written.
		If NodeExists(m_tvNodes, rootNode) Then
			pb.WriteProperty("Overall_Validation_Result", GetNodeState(FindNode(m_tvNodes, rootNode)))
		Else
            pb.WriteProperty("Overall_Validation_Result", GetNodeState(Nothing))
		End If
		
      '----- IQSW VALIDATION -----

      'Installation IQSW
      Dim IQSWnode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

        ' Keys are built by string concatenation, so with FileID "7" this checks "Root/7/0/0/0".
        ' The second segment picks installation (0) or operational (1), and the third picks
        ' software (0) or hardware (1).
        If (NodeExists(m_tvNodes, rootNode & "/" & 0 & "/" & 0 & "/0")) Then 'check is made for the installation IQSW
            IQSWnode = FindNode(m_tvNodes, rootNode & "/" & 0 & "/" & 0 & "/0") 'get the IQSW node
        End If 
        ' IQSWnode stays Nothing when the path is absent, and GetNodeState decides what that state
        ' is.
        pb.WriteProperty("Overall_IQSW_result", GetNodeState(IQSWnode))

        '----- IQHW VALIDATION -----

        'Installation IQHW
        Dim IQHWnode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

        ' With FileID "7" the installation-hardware key is "Root/7/0/1/0".
        If (NodeExists(m_tvNodes, rootNode & "/" & 0 & "/" & 1 & "/0")) Then 'check is made for the IQHW
            IQHWnode = FindNode(m_tvNodes, rootNode & "/" & 0 & "/" & 1 & "/0") 'get the IQHW node
        End If 
        ' The IQHW result is stored under the name that Row[2] of the summary table reads later.
        pb.WriteProperty("Overall_IQHW_result", GetNodeState(IQHWnode))

        '----- OQSW VALIDATION -----

        'Operational OQSW
        Dim OQSWnode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

        ' With FileID "7" the operational-software key is "Root/7/1/0/0".
        If (NodeExists(m_tvNodes, rootNode & "/" & 1 & "/" & 0 & "/0")) Then 'check is made for the operational OQSW
            OQSWnode = FindNode(m_tvNodes, rootNode & "/" & 1 & "/" & 0 & "/0") 'get the OQSW node
        End If
        pb.WriteProperty("Overall_OQSW_result", GetNodeState(OQSWnode))

        '----- OQHW VALIDATION -----

        'Operational OQHW
        Dim OQHWnode As DevExpress.XtraTreeList.Nodes.TreeListNode = Nothing

        ' With FileID "7" the operational-hardware key is "Root/7/1/1/0".
        If (NodeExists(m_tvNodes, rootNode & "/" & 1 & "/" & 1 & "/0")) Then 'check is made for the operational OQHW
            OQHWnode = FindNode(m_tvNodes, rootNode & "/" & 1 & "/" & 1 & "/0") 'get the OQHW node
        End If
        pb.WriteProperty("Overall_OQHW_result", GetNodeState(OQHWnode))
		
		
		'Get the DC
		ifcDC = clsValidFileInfo.DiagDC
		
		'Get computer name
		strPC = "PC " & ifcDC.TestSet.ComputerName
		
		'Fetch the instrument and cartridge IDs (if any)
		Dim strInstCartInfo As String
		' The same serial-number test is repeated further down to decide whether the instrument
		' details section is filled.
		strInstCartInfo = clsValidFileInfo.DiagDC.TestSet.Instrument.SerialNumber
		If strInstCartInfo <> "" Then
			strInstCartInfo = "(Instrument " & strInstCartInfo
			' With serial "X1" and cartridge "C2", the text becomes "(Instrument X1 Cartridge C2
			' )". The space before the closing parenthesis is kept.
			strInstCartInfo = strInstCartInfo & " Cartridge " & clsValidFileInfo.DiagDC.TestSet.Instrument.Clamshell.Identifier & " )"
		Else
			' This placeholder text goes into both hardware summary rows when no instrument serial
			' is set.
			strInstCartInfo = "(No instrument/cartridge selected)"
		End If
		
		'Load the XML
		Dim xmlDoc As New Interop.msxml4.DOMDocument40
		' Loading is synchronous, so the document can be queried right after loadXML returns.
		xmlDoc.async = False
		' loadXML returns False on a parse failure. Nothing has been changed at that point, and
		' the caller gets Nothing instead of a string.
		If Not xmlDoc.loadXML(strXMLValidationPreview) Then
			'Failed to load XML
			GetValidationPreview = Nothing
			Exit Function
		End If
		
		'Save version info to document
		If blnSaveVersionInfo Then
			' Version info is appended under the document element before any table is filled.
			SaveVersionInfo(ifcDC, xmlDoc.documentElement)
		End If
		'----- VALIDATION RUN SUMMARY TABLE -----
		
		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[1]/Cells/Cell[1]")
		' Each summary row gets a title in Cell[1], a description in Cell[2] and a result in
		' Cell[3]. Rows 1 to 4 map in turn to IQSW, IQHW, OQSW and OQHW.
		xmlModuleList.nodeTypedValue = "Installation Verification Software (" & strPC & ")"
        xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[1]/Cells/Cell[2]")
		xmlModuleList.nodeTypedValue = "Installation qualification for the Agilent " & strDefaultInstrumentName & " system software on " & strPC & "."
		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[1]/Cells/Cell[3]")
		xmlModuleList.nodeTypedValue = pb.ReadProperty("Overall_IQSW_result")


		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[2]/Cells/Cell[1]")
		xmlModuleList.nodeTypedValue = "Installation Verification Hardware " & strInstCartInfo
        xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[2]/Cells/Cell[2]")
		xmlModuleList.nodeTypedValue = "Installation qualification on Agilent " & strDefaultInstrumentName & " hardware " & strInstCartInfo & "."
		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[2]/Cells/Cell[3]")
		xmlModuleList.nodeTypedValue = pb.ReadProperty("Overall_IQHW_result")

		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[3]/Cells/Cell[1]")
		xmlModuleList.nodeTypedValue = "System Verification Software (" & strPC & ")"
        xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[3]/Cells/Cell[2]")
		xmlModuleList.nodeTypedValue = "Operational qualification for the Agilent " & strDefaultInstrumentName & " system software on " & strPC & "."
		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[3]/Cells/Cell[3]")
		xmlModuleList.nodeTypedValue = pb.ReadProperty("Overall_OQSW_result")

        xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[4]/Cells/Cell[1]")
		xmlModuleList.nodeTypedValue = "System Verification Hardware " & strInstCartInfo
        xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[4]/Cells/Cell[2]")
		xmlModuleList.nodeTypedValue = "Operational qualification on Agilent " & strDefaultInstrumentName & " hardware " & strInstCartInfo & "."
		xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/ValidationRunSummary/Table/Rows/Row[4]/Cells/Cell[3]")
		xmlModuleList.nodeTypedValue = pb.ReadProperty("Overall_OQHW_result")
		

		' Instrument, cartridge and chip tables are filled only when a serial number exists.
		' Otherwise only the HasData flag is set.
		If clsValidFileInfo.DiagDC.TestSet.Instrument.SerialNumber <> "" Then
			
			'----- INSTRUMENT / CART DETAILS -----
			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/HasData")
			xmlModuleList.nodeTypedValue = "true"
			
			'Instrument
            xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/InstrumentDetails/Table/Rows/Row[1]/Cells/Cell[2]") 'serial number
			xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.SerialNumber
			' An empty value is replaced by a single space, so the cell always holds non-empty
			' text.
			If xmlModuleList.nodeTypedValue = "" Then
				xmlModuleList.nodeTypedValue = " "
			End If

			'Friendly Name
			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/InstrumentDetails/Table/Rows/Row[2]/Cells/Cell[2]")
			' When the friendly name is empty, the serial number is shown in its place.
			If clsValidFileInfo.DiagDC.TestSet.Instrument.FriendlyName = "" Then
				xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.SerialNumber
			Else
				xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.FriendlyName
			End If
			If xmlModuleList.nodeTypedValue = "" Then
				xmlModuleList.nodeTypedValue = " "
			End If

			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/InstrumentDetails/Table/Rows/Row[3]/Cells/Cell[2]")
			xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.ProductNumber
			If xmlModuleList.nodeTypedValue = "" Then
				xmlModuleList.nodeTypedValue = " "
			End If

			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/InstrumentDetails/Table/Rows/Row[4]/Cells/Cell[2]")
			xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.FirmwareVersion
			If xmlModuleList.nodeTypedValue = "" Then
				xmlModuleList.nodeTypedValue = " "
			End If

			'Cartridge
			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/CartridgeDetails/Table/Rows/Row[1]/Cells/Cell[2]")
			xmlModuleList.nodeTypedValue = clsValidFileInfo.DiagDC.TestSet.Instrument.Clamshell.Identifier
			If xmlModuleList.nodeTypedValue = "" Then
				xmlModuleList.nodeTypedValue = " "
			End If
			
			
			' too much repeating code here
			If clsValidFileInfo.DiagDC.TestSet.HWTestChips.Count = 0 Then
				
				' With no test chips, the whole HWTestChips element is removed from the template
				' rather than left as an empty table.
				xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails")
				xmlModuleList.removeChild((xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/HWTestChips")))
				
			Else
				
				xmlTestChipsTable = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/HWTestChips/Table/Rows")
				nIndex = 1
				' Each chip appends one Row/Cells element with five cells: a 1-based running
				' number, the type text, the lot number, the offset and the intensity. For
				' example, two chips give rows numbered 1 and 2.
				For	Each hwTestChip In clsValidFileInfo.DiagDC.TestSet.HWTestChips
					
					xmlTestChipsRow = xmlTestChipsTable.appendChild(xmlDoc.createElement("Row"))
					xmlTestChipsCell = xmlTestChipsRow.appendChild(xmlDoc.createElement("Cells"))
					
					xmlCell = xmlTestChipsCell.appendChild(xmlDoc.createElement("Cell"))
					xmlCell.nodeTypedValue = nIndex
					
					xmlCell = xmlTestChipsCell.appendChild(xmlDoc.createElement("Cell"))
					' The chip is passed as a schema element so that its numeric Type can be
					' turned into the matching enumeration text.
					xmlCell.nodeTypedValue = GetEnumString(hwTestChip, "Type", hwTestChip.Type)
					
					xmlCell = xmlTestChipsCell.appendChild(xmlDoc.createElement("Cell"))
					xmlCell.nodeTypedValue = hwTestChip.LotNumber
					If xmlCell.nodeTypedValue = "" Then
						xmlCell.nodeTypedValue = " "
					End If
					' A new attribute object is created for each numeric cell, since one attribute
					' node is set on a single cell at a time.
					xmlTestChipsAttr = xmlDoc.createAttribute("text-align")
					xmlTestChipsAttr.nodeTypedValue = "right"
					xmlCell.attributes.setNamedItem((xmlTestChipsAttr))
					
					xmlCell = xmlTestChipsCell.appendChild(xmlDoc.createElement("Cell"))
					xmlCell.nodeTypedValue = hwTestChip.Offset
					If xmlCell.nodeTypedValue = "" Then
						xmlCell.nodeTypedValue = " "
					End If
					xmlTestChipsAttr = xmlDoc.createAttribute("text-align")
					xmlTestChipsAttr.nodeTypedValue = "right"
					xmlCell.attributes.setNamedItem((xmlTestChipsAttr))
					
					xmlCell = xmlTestChipsCell.appendChild(xmlDoc.createElement("Cell"))
					xmlCell.nodeTypedValue = hwTestChip.Intensity
					If xmlCell.nodeTypedValue = "" Then
						xmlCell.nodeTypedValue = " "
					End If
					xmlTestChipsAttr = xmlDoc.createAttribute("text-align")
					xmlTestChipsAttr.nodeTypedValue = "right"
					xmlCell.attributes.setNamedItem((xmlTestChipsAttr))
					nIndex = nIndex + 1
				Next hwTestChip
			End If
			
		Else
			
			'----- INSTRUMENT / CART DETAILS -----
			xmlModuleList = xmlDoc.selectSingleNode("ValidationPreview/InstrumentCartridgeDetails/HasData")
			' With HasData set to "false", the instrument and cartridge tables keep their template
			' content.
			xmlModuleList.nodeTypedValue = "false"
			
		End If
		
		'----- MODULES USED -----
		xmlModuleListEdit = xmlDoc.selectSingleNode("ValidationPreview/ProductList/Product/ModuleList")
		' The module list is filled only when the template has a ModuleList element.
		If Not (xmlModuleListEdit Is Nothing) Then
			' The loop runs from the top index down to 0, so modules are appended in reverse array
			' order. Three entries are added as indices 2, 1 and then 0.
			Dim license As Interop.AgtLicenseAccess.ModuleType() = CType(VB6.CopyArray(UpgradeSupport.AgtLicenseAccessCProductId_definst.GetModuleInfos()), Interop.AgtLicenseAccess.ModuleType())
			'Add all installed licenses to the module list
			For nIndex = UBound(license) To 0 Step -1
				If ctrlValidation.GetArrayBound(license) <> -1 Then
					xmlModule = xmlModuleListEdit.appendChild(xmlDoc.createElement("Module"))
					' Each Module element gets an Id child holding the module name and a Key child
					' holding its key.
					xmlModule.appendChild(xmlDoc.createElement("Id")).nodeTypedValue = license(nIndex).Name
					xmlModule.appendChild(xmlDoc.createElement("Key")).nodeTypedValue = license(nIndex).Key
				End If
			Next nIndex
		End If
		
		'Done, set preview details
		strXML = xmlDoc.xml
		' The whole edited document is returned as one XML string.
		GetValidationPreview = strXML
		
	End Function
	
    ''' <summary>
    ''' Takes the version tree from the data container, drops the Version entry whose Number is '0',
    ''' and appends what remains under the given parent element. If the container has no version
    ''' info, nothing is added.
    ''' </summary>
    Private Sub SaveVersionInfo(ByVal ifcDC As Interop.AgtDiagDCCont.AgtVespucciDiagDC, ByVal XMLParentNode As Interop.msxml4.IXMLDOMElement)

        'Need to grab the version info
        Dim VersionNode As Interop.msxml4.IXMLDOMNode = ifcDC.VersionInfo
        'Remove the version numbered 0
        Dim ChildVersionNode As Interop.msxml4.IXMLDOMNode = Nothing
        If VersionNode Is Nothing = False Then
            ' The XPath matches a Version child whose Number child has the text '0'. Only the
            ' first such match is removed.
            ChildVersionNode = VersionNode.selectSingleNode("Version[Number = '0']")
        End If
        If ChildVersionNode Is Nothing = False Then
            ' The removal is made on the node returned by VersionInfo, before that node is
            ' appended.
            VersionNode.removeChild(ChildVersionNode)
        End If

        'Insert the version info into our doc if we have any
        If VersionNode Is Nothing = False Then
            XMLParentNode.appendChild(VersionNode)
        End If
    End Sub

    ''' <summary>
    ''' Looks up the named property's metadata on the element and indexes its Enumerations
    ''' collection with the numeric value. The returned text is whatever that collection holds for
    ''' the value.
    ''' </summary>
    Private Function GetEnumString(ByVal DCSchemaElement As Interop.AgtDataAccess.IDCSchemaElement, ByVal strName As String, ByVal value As Long) As String
        Dim enumTbl As Object
        enumTbl = DCSchemaElement.DCPropertyInfo(strName).Enumerations
        GetEnumString = enumTbl(value)
    End Function
End Module
