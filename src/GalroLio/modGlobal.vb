Option Strict Off
Option Explicit On

Imports System.Text
Imports DevExpress.XtraTreeList
Imports DevExpress.XtraTreeList.Nodes

''' <summary>
''' What the whole context shares: the trace log, the error box, the images of the tree's nodes and
''' the look-ups of nodes by key and by test ID.
''' </summary>
Module modGlobal

    Public Codesite As New CodesiteTrace("GalroLio", Color.Green)

    ''' <summary>
    ''' Indices of ImgLstTreeViewImages. A worse state has the larger index, since a parent node
    ''' shows the largest index of its children.
    ''' </summary>
    Public Enum NodeImageType
        imgNoTestSelected = 2
        imgTestPassed = 3
        imgTestWithMixedResults = 4
        imgTestFailed = 5
        imgTestSelectionNotAllowed = 6
        imgSomeTestsSelected = 7
        imgAllTestsSelected = 8
        imgRunPending = 9
    End Enum

    ''' <summary>The verification context's own menu actions.</summary>
    Public Enum AGILENTVALIDATIONCONTEXT_MENU_ACTIONS__ENUMS
        POPUP_MNU_ACTION_VERIFY = 401
    End Enum

    ''' <summary>Trace categories of this context.</summary>
    Public Enum Categories
        UICompAbar
    End Enum

    Public Sub ShowError(ByRef ex As Exception)
        Codesite.TraceError(ex.ToString)
        MessageBox.Show(ex.Message, "2100 Expert", MessageBoxButtons.OK, MessageBoxIcon.Error)
    End Sub

    ''' <summary>The node whose key (column 1) is strKey, or Nothing.</summary>
    Public Function FindNode(ByVal tree As TreeList, ByVal strKey As String) As TreeListNode
        Return FindIn(tree.Nodes, Function(n) String.Equals(n.GetKey(), strKey, StringComparison.OrdinalIgnoreCase))
    End Function

    Public Function NodeExists(ByVal tree As TreeList, ByVal strKey As String) As Boolean
        Return FindNode(tree, strKey) IsNot Nothing
    End Function

    ''' <summary>The first node whose Tag is the test ID lngID, or Nothing.</summary>
    Public Function FindNodeByTag(ByVal tree As TreeList, ByVal lngID As Integer) As TreeListNode
        Return FindIn(tree.Nodes, Function(n) n.Tag IsNot Nothing AndAlso IsNumeric(n.Tag) AndAlso CInt(n.Tag) = lngID AndAlso n.Nodes.Count = 0)
    End Function

    Private Function FindIn(ByVal nodes As TreeListNodes, ByVal match As Func(Of TreeListNode, Boolean)) As TreeListNode
        Dim found As TreeListNode
        For Each nod As TreeListNode In nodes
            If match(nod) Then Return nod
            found = FindIn(nod.Nodes, match)
            If found IsNot Nothing Then Return found
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' The state of a node as a key of frmDialog.cntlImageListTestStatus; a missing node is
    ''' "Not selected".
    ''' </summary>
    Public Function GetNodeState(ByVal nod As TreeListNode) As String
        If nod Is Nothing Then Return "Not selected"
        Select Case nod.ImageIndex
            Case NodeImageType.imgTestPassed : Return "Executed, passed"
            Case NodeImageType.imgTestFailed : Return "Executed, failed"
            Case NodeImageType.imgTestWithMixedResults : Return "Executed, mixed results after multiple execution(s)"
            Case NodeImageType.imgSomeTestsSelected, NodeImageType.imgAllTestsSelected : Return "Selected"
            Case NodeImageType.imgRunPending : Return "Execution pending"
            Case 10 : Return "Executing"
            Case Else : Return "Not selected"
        End Select
    End Function

    Declare Auto Function PathCompactPathEx Lib "shlwapi.dll" (ByVal pszOut As StringBuilder, ByVal szPath As String, ByVal cchMax As Integer, ByVal dwFlags As Integer) As Boolean

    Public Function TruncatePath(ByVal path As String, ByVal length As Integer) As String
        Dim sb As New StringBuilder(length + 1)
        PathCompactPathEx(sb, path, length + 1, 0)
        Return sb.ToString()
    End Function

    ''' <summary>XPath normalize-space: trimmed, inner runs of white space as one blank.</summary>
    Public Function NormalizeSpace(ByVal str As String) As String
        Return String.Join(" ", str.Split(New Char() {" "c, ControlChars.Tab, ControlChars.Cr, ControlChars.Lf}, StringSplitOptions.RemoveEmptyEntries))
    End Function

    ''' <summary>XPath substring-after: the text after the first strFind, or "".</summary>
    Public Function SubstringAfter(ByVal str As String, ByVal strFind As String) As String
        Dim i As Integer = str.IndexOf(strFind, StringComparison.Ordinal)
        Return If(i < 0, "", str.Substring(i + strFind.Length))
    End Function

    ''' <summary>XPath substring-before: the text before the first strFind, or "".</summary>
    Public Function SubstringBefore(ByVal str As String, ByVal strFind As String) As String
        Dim i As Integer = str.IndexOf(strFind, StringComparison.Ordinal)
        Return If(i < 0, "", str.Substring(0, i))
    End Function

End Module
