Option Strict On
Option Explicit On
Option Infer Off

Imports DevExpress.XtraTreeList.Nodes
Imports Interop

''' <summary>
''' This module defines exensions to the DevExpress TreeListNode object that are
''' used to access custom data stored within each node.
''' </summary>
''' <remarks></remarks>
Module TreeListNodeExtensions

#Region "Const"

    ''' <summary>
    ''' Indexes into the node's item values. Index 0 holds the displayed text (see DisplayText),
    ''' so the custom data starts at 1. Getters and setters share these slots, so each index
    ''' must stay distinct.
    ''' </summary>
    Private Const KEY_COLUMN As Integer = 1                        ' unique key for the node
    Private Const TOOLTIP_COLUMN As Integer = 2                    ' text to display in the tooltip
    Private Const FILE_PATH_COLUMN As Integer = 3                  ' full file path including the file name 
    Private Const ASSAY_COLUMN As Integer = 4                      ' Assay object
    Private Const TRANSACTION_COLUMN As Integer = 5                ' Transaction object.
    Private Const ACTIVE_SAMPLE_COLUMN As Integer = 6              ' sample key for active data sheet (sample) indicator icon  


#End Region

#Region "Extensions"

    ''' <summary>
    ''' This extension defines a function to get key for this node that is unique amongst 
    ''' all nodes in the treeview.  Used to associate a container with the relevant node
    ''' in the view of document windows.
    ''' </summary>
    ''' <param name="treeNode">node to extend</param>
    ''' <returns>key for this node that is unique amongst all nodes in the treeview</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Key(ByRef treeNode As TreeListNode) As Object
        ' The value is returned as stored, with no cast, so any object type can serve as the
        ' key.
        Return treeNode.Item(KEY_COLUMN)
    End Function


    ''' <summary>
    ''' This extension defines a function to get the text displayed in the dataset box's
    ''' tooltip for this node.  The tooltip need not be identcal to the text displayed in the 
    ''' treeview.
    ''' </summary>
    ''' <param name="treeNode">>node to extend</param>
    ''' <returns>tooltip for this node</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Tooltip(ByRef treeNode As TreeListNode) As String
        ' Shares its name with the Tooltip setter below; the two overloads differ only by the
        ' value parameter.
        Return CType(treeNode.Item(TOOLTIP_COLUMN), String)
    End Function
    
    ''' <summary>
    ''' This extension defines a function to get the complete file path for this node,
    ''' i.e. the projects, experiments, etc. folders and the filename
    ''' </summary>
    ''' <param name="treeNode">node to extend</param>
    ''' <returns>the file path for this node</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function FilePath(ByRef treeNode As TreeListNode) As String
        Return CType(treeNode.Item(FILE_PATH_COLUMN), String)
    End Function

    ''' <summary>
    ''' This extension defines a function to get the Assay for this node.
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Assay(ByRef treeNode As TreeListNode) As AgtAssayManagement.Assay
        ' The cast throws InvalidCastException when the slot holds an object of any other
        ' type.
        Return CType(treeNode.Item(ASSAY_COLUMN), AgtAssayManagement.Assay)
    End Function

    ''' <summary>
    ''' This extension defines a function to get the data container for this node.
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function DataContainer(ByRef treeNode As TreeListNode) As AgtDataContainer.IAgtVespucciDC
        ' Reads the assay slot rather than a slot of its own. It succeeds only when the object
        ' stored there also implements the data container interface.
        Return CType(treeNode.Item(ASSAY_COLUMN), AgtDataContainer.IAgtVespucciDC)
    End Function

    ''' <summary>
    ''' This extension defines a function to get transaction associated with this node.
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Transaction(ByRef treeNode As TreeListNode) As Transaction
        ' Holds the Transaction wrapper whose Commit and Rollback end the container
        ' transaction for this node.
        Return CType(treeNode.Item(TRANSACTION_COLUMN), Transaction)
    End Function


    ''' <summary>
    ''' This extension defines a function to get the current active well(sample) for 
    ''' this data file assay
    ''' It acts as the key into the datacontainer object for sample associated with this node.
    ''' (required by the datasheet component to display the correct sample data)
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Function ActiveSampleKey(ByRef treeNode As TreeListNode) As Integer
        ' If the slot holds Nothing this returns 0, and callers cannot tell that apart from a
        ' real key of 0. A non-numeric value throws.
        Return CType(treeNode.Item(ACTIVE_SAMPLE_COLUMN), Integer)
    End Function

    ''' <summary>
    ''' This extension defines a procedure to set the node's text. Makes it easier to identify
    ''' calls to the procedure than if the item list index was hard coded (since most indexes
    ''' are different).
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <param name="newVal"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub DisplayText(ByRef treeNode As TreeListNode, ByVal newVal As String)
        ' Index 0 is kept apart from the data slots above, so setting the text never
        ' overwrites custom data.
        treeNode.Item(0) = newVal
    End Sub

    ''' <summary>
    ''' This extension defines a procedure to set the node's tooltp. Makes it easier to identify
    ''' calls to the procedure than if the item list index was hard coded (since most indexes
    ''' are different).
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <param name="newVal"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub Tooltip(ByRef treeNode As TreeListNode, ByVal newVal As String)
        ' Changes only the stored tooltip; the displayed text in index 0 is untouched.
        treeNode.Item(TOOLTIP_COLUMN) = newVal
    End Sub
    

    ''' <summary>
    ''' This extension defines a procedure to set the node's filepath. Makes it easier to identify
    ''' calls to the procedure than if the item list index was hard coded (since most indexes
    ''' are different).
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <param name="newVal"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub FilePath(ByRef treeNode As TreeListNode, ByVal newVal As String)
        treeNode.Item(FILE_PATH_COLUMN) = newVal
    End Sub

    ''' <summary>
    ''' This extension defines a procedure to set a node's active Sample Key.
    ''' </summary>
    ''' <param name="treeNode"></param>
    ''' <param name="newVal"></param>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()> _
    Public Sub ActiveSampleKey(ByRef treeNode As TreeListNode, ByVal newVal As Integer)
        ' Stored as a boxed Integer, which the getter converts back with CType.
        treeNode.Item(ACTIVE_SAMPLE_COLUMN) = newVal
    End Sub

#End Region

End Module
