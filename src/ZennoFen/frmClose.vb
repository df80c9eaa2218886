' A dialog that lists file names, all preselected, and records whether the user answered Yes, No
' or Cancel. Callers fill it with Initialize before showing it. After it closes, they read
' UserResponse and GetSelectedFiles. Yes and No copy the selected item strings in list order,
' while Cancel leaves the selection result empty.
Option Strict Off
Option Explicit On

Imports Microsoft.VisualBasic.Compatibility

Friend Class frmClose
	Inherits System.Windows.Forms.Form
	
	''' <summary>
	''' This stays None from Initialize until a button is pressed, so closing the form any other way
	''' reports None.
	''' </summary>
	Private mlngUserResponse As System.Windows.Forms.DialogResult
	
	Private mlngSelectedFileCount As Integer
	''' <summary>
	''' This is filled only by Yes or No. Initialize erases it, and it stays erased when nothing was
	''' selected.
	''' </summary>
	Private mstrSelectedFiles() As String

    Private Sub cmdCancel_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdCancel.Click
        Try
            mlngUserResponse = System.Windows.Forms.DialogResult.Cancel
            Me.Close()
        Catch excep As Exception
            ApplicationConstants.ShowError(excep)
        End Try
    End Sub

    Private Sub cmdNo_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdNo.Click

        Dim lngForLoopVariable As Integer
        Dim lngItem As Integer

        Try

            ' The response is recorded before the selection is read, so an empty selection or a
            ' failed copy still reports No.
            mlngUserResponse = System.Windows.Forms.DialogResult.No
            'get a list of the selected items
            mlngSelectedFileCount = Me.lstFiles.SelectedItems.Count
            If mlngSelectedFileCount = 0 Then
                Close()
                Exit Sub
            End If

            ' The array is sized to the selected count, and the loop walks every item, so it fills
            ' in list order. For example, with five items where the second and fourth are
            ' selected, the count is 2, element 0 holds item 1 and element 1 holds item 3.
            ReDim mstrSelectedFiles(mlngSelectedFileCount - 1)

            For lngForLoopVariable = 0 To Me.lstFiles.Items.Count - 1
                If Me.lstFiles.GetSelected(lngForLoopVariable) Then
                    mstrSelectedFiles(lngItem) = VB6.GetItemString(Me.lstFiles, lngForLoopVariable)
                    lngItem = lngItem + 1
                End If
            Next lngForLoopVariable

        Catch excep As Exception
            ApplicationConstants.ShowError(excep)
        End Try
        ' Close sits after the Catch, so the dialog still closes once any error has been shown.
        Close()
    End Sub

    ''' <summary>
    ''' This works the same way as the No handler but records Yes.
    ''' </summary>
    Private Sub cmdYes_Click(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles cmdYes.Click

        Dim lngForLoopVariable As Integer
        Dim lngItem As Integer

        Try
            mlngUserResponse = System.Windows.Forms.DialogResult.Yes

            'get a list of the selected items
            mlngSelectedFileCount = Me.lstFiles.SelectedItems.Count
            If mlngSelectedFileCount = 0 Then
                Close()
                Exit Sub
            End If

            ReDim mstrSelectedFiles(mlngSelectedFileCount - 1)

            For lngForLoopVariable = 0 To Me.lstFiles.Items.Count - 1
                If Me.lstFiles.GetSelected(lngForLoopVariable) Then
                    mstrSelectedFiles(lngItem) = VB6.GetItemString(Me.lstFiles, lngForLoopVariable)
                    lngItem = lngItem + 1
                End If
            Next lngForLoopVariable

        Catch excep As Exception
            ApplicationConstants.ShowError(excep)
        End Try
        Close()
    End Sub

    Friend WriteOnly Property HelpFile() As String
        Set(ByVal Value As String)
            HtmlHelpControl1.HelpFile = Value
        End Set
    End Property
	
    Friend ReadOnly Property UserResponse() As System.Windows.Forms.DialogResult
        Get
            UserResponse = mlngUserResponse
        End Get
    End Property
	
	''' <summary>
	''' Resets the earlier results, then adds each name and selects it, so every file starts
	''' selected. The item index matches lngIndex because the list is cleared first.
	''' </summary>
	Friend Sub Initialize(ByRef strFiles() As String)
		
		Dim lngIndex As Integer
		
		mlngUserResponse = System.Windows.Forms.DialogResult.None
		
		mlngSelectedFileCount = 0
		Erase mstrSelectedFiles
		
		lstFiles.Items.Clear()
		
		For lngIndex = 0 To strFiles.Length - 1
			
			lstFiles.Items.Add(strFiles(lngIndex))
			lstFiles.SetSelected(lngIndex, True)
			
		Next 
		
	End Sub
	
	''' <summary>
	''' Returns what the last Yes or No recorded. After Cancel, or when nothing was selected, the
	''' count is 0.
	''' </summary>
	Friend Sub GetSelectedFiles(ByRef lngCount As Integer, ByRef strFiles() As String)
		lngCount = mlngSelectedFileCount
		strFiles = VB6.CopyArray(mstrSelectedFiles)
	End Sub

    Private Sub frmClose_Load(ByVal eventSender As System.Object, ByVal eventArgs As System.EventArgs) Handles MyBase.Load
        ' The control expects the topic as a string, so the numeric topic constant is converted.
        HtmlHelpControl1.HelpTopic = Convert.ToString(ApplicationConstants.IDH_UI_FRAMEWORK_2100_EXPERT_CLOSE_DIALOG)
    End Sub
End Class
