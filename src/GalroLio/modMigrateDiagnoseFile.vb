''' <summary>
''' Re-saves a diagnose file through AgtVespucciDiagDC into a fresh temp file, loads that file as
''' XML, and sets each Test element's key attribute to the value of its ID child. If any key
''' changed, the edited XML is saved over the temp file and its path is returned for the caller to
''' own. Otherwise the temp file is deleted and an empty string is returned.
''' </summary>
Module modMigrateDiagnoseFile

    Public Function OnDemandMigrateDiagnoseFile(ByRef strFileName As String) As String
        ' Open the file and save it

        On Error GoTo Proc_Err

        Dim bMigrationRequired As Boolean = False
        Dim ifcVespucciDiagDC As New AgtDiagDCCont.AgtVespucciDiagDC

        ifcVespucciDiagDC.Open(strFileName, True)

        ' GetTempFileName creates an empty file, and Save then writes into it.
        Dim strTemp As String = System.IO.Path.GetTempFileName()

        ifcVespucciDiagDC.CompressionTechnique = AgtDataAccess.DM_COMPRESSION_TECHNIQUES.AGT_COMP_DONT_CHANGE
        ifcVespucciDiagDC.Save(strTemp)

        ifcVespucciDiagDC = Nothing

        Dim mdocDoc As New msxml4.DOMDocument40Class
        ' Stops external entities and DTDs from being resolved while loading.
        mdocDoc.resolveExternals = False

        If mdocDoc.load(strTemp) = False Then
            Err.Raise(vbObjectError, , "Failed to migrate Diagnose File (MSXML Error: " + mdocDoc.parseError.reason + ")!")
        End If

        Dim mlistlist As msxml4.IXMLDOMNodeList
        Dim mnodeTempTest As msxml4.IXMLDOMNode
        Dim mnodeTestIDAttr As msxml4.IXMLDOMNode
        Dim mnodeBeginTestXmlId As msxml4.IXMLDOMNode

        mlistlist = mdocDoc.documentElement.selectNodes("//Test")
        For Each mnodeTempTest In mlistlist	' Cycle through all Test nodes...
            mnodeTestIDAttr = mnodeTempTest.selectSingleNode("./@key")
            mnodeBeginTestXmlId = mnodeTempTest.selectSingleNode("./ID")
            ' A Test element missing its key attribute or ID child makes this line raise an error,
            ' which is handled at Proc_Err.
            If mnodeTestIDAttr.nodeTypedValue <> mnodeBeginTestXmlId.nodeTypedValue Then
                bMigrationRequired = True
                mnodeTestIDAttr.nodeTypedValue = mnodeBeginTestXmlId.nodeTypedValue
            End If
        Next

        If bMigrationRequired = True Then
            mdocDoc.save(strTemp)
            OnDemandMigrateDiagnoseFile = strTemp
        Else
            System.IO.File.Delete(strTemp)
            OnDemandMigrateDiagnoseFile = ""
        End If

PROC_EXIT:
        Exit Function

Proc_Err:
        Codesite.TraceError("Error " & CStr(Err.Number) & " (" & Err.Description & ") in procedure OnDemandMigrateDiagnoseFile of Form Form1")
        If System.IO.File.Exists(strTemp) Then
            ' Clean up
            System.IO.File.Delete(strTemp)
        End If
        ' The temp file is deleted before re-raising, so a failed migration never leaves a temp
        ' path behind.
        Err.Raise(Err.Number, Err.Source, Err.Description, Err.HelpFile, Err.HelpContext)
        Resume PROC_EXIT
    End Function
End Module
