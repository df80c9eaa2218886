' Shows a list of file names, all selected at first, and records whether the user answered Yes, No
' or Cancel. Initialize must run first: it resets the answer, count and array, then fills and
' selects the list. Yes and No copy the still-selected names into a private array before closing.
' Cancel closes without collecting any names. The caller then reads UserResponse and
' GetSelectedFiles.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility
Friend Class frmClose
	Inherits System.Windows.Forms.Form

    'API to add horizontal scroll bar to listbox
    Private Const LB_SETHORIZONTALEXTENT As Integer = &H194
	
	Private Declare Function SendMessageByNum Lib "user32"  Alias "SendMessageA"(ByVal hWnd As Integer, ByVal wMsg As Integer, ByVal wParam As Integer, ByVal lParam As Integer) As Integer

    '///////////////////////////////////////////////////////////////////////////////
    'Private variables
    '///////////////////////////////////////////////////////////////////////////////
	Private mlngUserResponse As System.Windows.Forms.DialogResult
	''' <summary>
	''' The count and array are set only by Yes or No with at least one selection; otherwise they
	''' keep the 0 and Nothing set by Initialize.
	''' </summary>
	Private mlngSelectedFileCount As Integer
	Private mstrSelectedFiles() As String
	
    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        On Error GoTo eh
        mlngUserResponse = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
        Exit Sub
eh:
        Call ShowError(Err.GetException)
    End Sub
	
    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click
        On Error GoTo eh
        Dim i As Integer
        Dim j As Integer

        mlngUserResponse = System.Windows.Forms.DialogResult.No
        mlngSelectedFileCount = lstFiles.SelectedItems.Count
        If mlngSelectedFileCount = 0 Then
            Me.Close()
            Exit Sub
        End If
        ' j walks the array slots while i walks the list, so selections pack in order; selecting
        ' items 0 and 2 of three fills slots 0 and 1.
        ReDim mstrSelectedFiles(mlngSelectedFileCount - 1)
        For i = 0 To lstFiles.Items.Count - 1
            If lstFiles.GetSelected(i) Then
                mstrSelectedFiles(j) = VB6.GetItemString(lstFiles, i)
                j = j + 1
            End If
        Next
' Normal completion also falls through to this label; Err.Number is then zero, so only Close runs.
eh:
        If Err.Number <> 0 Then Call ShowError(Err.GetException)
        Me.Close()
    End Sub
	
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click
        On Error GoTo eh
        Dim i As Integer
        Dim j As Integer

        mlngUserResponse = System.Windows.Forms.DialogResult.Yes
        mlngSelectedFileCount = lstFiles.SelectedItems.Count
        If mlngSelectedFileCount = 0 Then
            Me.Close()
            Exit Sub
        End If
        ' Same packing as the No button; only the recorded answer differs.
        ReDim mstrSelectedFiles(mlngSelectedFileCount - 1)
        For i = 0 To lstFiles.Items.Count - 1
            If lstFiles.GetSelected(i) Then
                mstrSelectedFiles(j) = VB6.GetItemString(lstFiles, i)
                j = j + 1
            End If
        Next
eh:
        If Err.Number <> 0 Then Call ShowError(Err.GetException)
        Me.Close()
    End Sub
	
	Public WriteOnly Property HelpFile() As String
		Set(ByVal Value As String)
			HtmlHelpControl1.HelpFile = Value
		End Set
	End Property
	
	Public ReadOnly Property UserResponse() As System.Windows.Forms.DialogResult
		Get
			UserResponse = mlngUserResponse
		End Get
	End Property
	
	Public Sub Initialize(ByRef strFiles() As String)
		Dim i As Integer
		
		On Error GoTo eh
		' None stays the answer if the form is closed without pressing any button.
		mlngUserResponse = System.Windows.Forms.DialogResult.None
		mlngSelectedFileCount = 0
		mstrSelectedFiles = Nothing
		
		lstFiles.Items.Clear()
		' Every name starts selected, so an immediate Yes or No covers all files.
		For i = 0 To UBound(strFiles)
			Call lstFiles.Items.Add(strFiles(i))
			lstFiles.SetSelected(i, True)
		Next 
		Call AddHScrollToListBox(lstFiles)
		
eh: 
		If Err.Number <> 0 Then Call ShowError(Err.GetException)
	End Sub
	
    Public Sub GetSelectedFiles(ByRef lngCount As Integer, ByRef strFiles As Array)
        ' The count is 0 and the copied array empty when nothing was collected.
        lngCount = mlngSelectedFileCount
        strFiles = VB6.CopyArray(mstrSelectedFiles)
    End Sub
	
	' PURPOSE:  Add horizontal scroll bar to list box.  Keep in mind that this will work only in noneditable listboxes
	Private Sub AddHScrollToListBox(ByVal lst As System.Windows.Forms.ListBox)
		
		Dim lngCtr As Integer
		Dim sngCurWidth As Single
		' The extent is the widest item in pixels plus 5; a widest item of 300 gives 305.
		Dim lngMaxWidth As Integer
		
		For lngCtr = 0 To lst.Items.Count - 1
			' Width is measured in the form's own font, matching what the list draws.
			sngCurWidth = CreateGraphics.MeasureString(VB6.GetItemString(lst, lngCtr), Font).Width
			' CInt rounds to the nearest whole pixel before the comparison with the next item.
			If sngCurWidth > lngMaxWidth Then lngMaxWidth = CInt(sngCurWidth)
		Next 
		
		'Add horizontal scroll bar to listbox (the list box's own LB_SETHORIZONTALEXTENT)
		lst.HorizontalScrollbar = True
		lst.HorizontalExtent = lngMaxWidth + 5
	End Sub
	
    Private Sub frmClose_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        Me.HtmlHelpControl1.HelpTopic = CStr(modAppConstants.IDH_UI_FRAMEWORK_2100_EXPERT_CLOSE_DIALOG)
    End Sub
End Class
