Option Strict Off
Option Explicit On

Imports DevExpress.XtraTreeList.Nodes

Module TreeListNodeExtensions
    ''' <summary>
    ''' Returns the Key Value 
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetKey(ByRef treeNode As TreeListNode) As String
        ' Column 1 holds the key and column 0 holds the display text. An empty cell yields ""
        ' rather than Nothing.
        Dim keyValue As Object = treeNode.Item(1)
        If (keyValue IsNot Nothing) Then
            Return keyValue.ToString
        End If

        Return ""
    End Function
    ''' <summary>
    ''' returns Display String
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function GetDisplayString(ByRef treeNode As TreeListNode) As String

        Dim displayValue As Object = treeNode.Item(0)
        If (displayValue IsNot Nothing) Then
            Return displayValue.ToString
        End If

        Return ""
    End Function
    ''' <summary>
    ''' Sets DisplayString
    ''' </summary>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub SetDisplayString(ByRef treeNode As TreeListNode, ByVal newVal As String)
        treeNode.Item(0) = newVal
    End Sub
    ''' <summary>
    ''' Sets both the normal and selected icon.
    ''' </summary>
    ''' <param name="treeNode">The Node</param>
    ''' <param name="newVal">The index of the image to be used as the icon.</param>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub SetImageIndices(ByRef treeNode As TreeListNode, ByVal newVal As Integer)
        ' The same index is set for both states, so the icon does not change when the node is
        ' selected.
        treeNode.ImageIndex = newVal
        treeNode.SelectImageIndex = newVal
    End Sub

End Module

''' <summary>
''' Contains static definitions of vars that should be shared across
''' multiple callers.
''' </summary>
Module UpgradeSupport
    ''' <summary>
    ''' This single instance is shared by every caller and is created on first use of this module.
    ''' The licence list in the preview reads from it.
    ''' </summary>
    Friend AgtLicenseAccessCProductId_definst As New Interop.AgtLicenseAccess.CProductId
End Module
