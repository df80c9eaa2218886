' Runs several data-context jobs: the workflow level and version shown in the context bar, an HTML
' preview in the file-open dialog, the page setup and export dialogs, and switching tabs in the
' data context tree. LaunchExportDialog picks an exporter by chipset type and hands it an Export
' object set up through Init. The exporter then calls back into Export's LogEvent, ProgressTask
' and SaveImages. SaveImages groups images of the same type and sends each group to a UI
' component. TemporaryEventDisabler keeps a counter shared by all its instances, so nested uses
' unhook and rehook the tree's selection handler only once.
Imports System.Text.RegularExpressions

Imports Interop.AgtAssayManagement
Imports Interop.AgtAudittrailUtils
Imports Interop.AgtCellularExport
Imports Interop.AgtDCPreview
Imports Interop.AgtDataAccess
Imports Interop.AgtDataContainer
Imports Interop.AgtFSProviderUtils
Imports Interop.AgtFileOpenDialog
Imports Interop.AgtUIFramework
Imports BASecurity
Imports Microsoft.VisualBasic.Compatibility.VB6
Imports System.Runtime.InteropServices.Marshal
Imports System.Runtime.InteropServices.ComClassAttribute
Imports System.Runtime.InteropServices


Imports System.Guid

Partial Public NotInheritable Class CtrlDataContext
	Inherits System.Windows.Forms.UserControl

#Region "Member Variables"

#End Region

#Region "Workflow"

	''' <summary>
	''' Writes "level (Version n of m)" to the context bar, and only in secure mode. With no
	''' argument it uses the current assay's chipset, and with no assay it does nothing.
	''' </summary>
	Private Sub UpdateDocStateInContextBar(Optional ByVal ifcChipSet As AgtDataContainer.IChipset = Nothing)
		If Not appContext.IsSecureMode Then Exit Sub
		' Set to nothing is like if no argument.
		If ifcChipSet Is Nothing Then
			If CurrentAssay Is Nothing Then Exit Sub
			ifcChipSet = CurrentAssay.AgtVespucciDC.Chipset
		End If

		Dim sCurrentWorkflowLevel As String
		sCurrentWorkflowLevel = GetCurrentWorkflowLevel(ifcChipSet.Method.CurrentWorkflowLevelID)

		Dim strDocState As String
		' The version numbers always come from CurrentAssay's container, even when a chipset was
		' passed in. For example, level "Review", version 3, last version 5 gives "Review (Version
		' 3 of 5)".
		strDocState = String.Format("{0} (Version {1} of {2})", sCurrentWorkflowLevel, CurrentAssay.AgtVespucciDC.Version.ToString(), CurrentAssay.AgtVespucciDC.LastVersion.ToString())
		If Not String.IsNullOrEmpty(strDocState) Then
			appContext.UIFWInteraction.ContextBar.DocumentState = strDocState
		End If
	End Sub

	''' <summary>
	''' Overwrites the incoming ID with the current assay method's CurrentWorkflowLevelID, then
	''' looks for that ID among the workflow levels. Returns an empty string when the container or
	''' method is missing, or when no level matches.
	''' </summary>
	Private Function GetCurrentWorkflowLevel(ByRef strWorkflowLevelID As String) As String
		If Not CurrentAssay.AgtVespucciDC Is Nothing Then
			Dim ifcMethod As AgtDataContainer.IMethod
			Dim ifcWorkflowLevel As AgtDataContainer.IWorkflowLevel
			ifcMethod = CurrentAssay.AgtVespucciDC.Chipset.Method
			If Not ifcMethod Is Nothing Then
				strWorkflowLevelID = ifcMethod.CurrentWorkflowLevelID
				' The first level whose ID matches wins, so a duplicate ID later in the list is
				' never returned.
				For Each ifcWorkflowLevel In ifcMethod.Workflow.WorkflowLevels
					If ifcWorkflowLevel.ID = strWorkflowLevelID Then
						Return ifcWorkflowLevel.Name
					End If
				Next ifcWorkflowLevel
			End If
		End If
		Return String.Empty
	End Function

#End Region

#Region "UI Components"

       ''' <summary>
       ''' Renders a preview of the newly selected file into the dialog's HTML document. If anything
       ''' throws, the old preview stays in place.
       ''' </summary>
       Private Sub fileOpenDialog_OnFileChange(ByVal strNewFileName As String) Handles fileOpenDialog.OnFileChange

           Try
               Dim objDCPreview As CDCPreview = New CDCPreview
               Dim objDA As New AgtDataManager.AgtDataAccess
               Dim strHTML As String

               ' Secure mode adds the audit section to the data blocks, notes and method sections.
               ' The preview flags are combined by adding them.
               If appContext.IsSecureMode Then
                   strHTML = objDCPreview.HTMLPreview(objDA.Preview((strNewFileName)), PreviewInfo.preDataBlocks + PreviewInfo.preNotes + PreviewInfo.preAudit + PreviewInfo.preMethod)
               Else
                   strHTML = objDCPreview.HTMLPreview(objDA.Preview((strNewFileName)), PreviewInfo.preDataBlocks + PreviewInfo.preNotes + PreviewInfo.preMethod)
               End If

               Dim objHTMLDoc As mshtml.HTMLDocument = CType(fileOpenDialog.HTMLDoc, mshtml.HTMLDocument)

               If objHTMLDoc Is Nothing Then Exit Sub
               objHTMLDoc.body.innerHTML = strHTML
               ' The stylesheet path comes from the "AppStyleSheet" registry value. It is added
               ' only when the document has no sheet yet, so changing files many times does not
               ' stack sheets.
               If objHTMLDoc.styleSheets.length = 0 Then
                   objHTMLDoc.createStyleSheet(CStr(GetRegistryValue("AppStyleSheet")), 0)
               End If
           Catch ex As Exception
               ' Errors are only traced and never shown, so a file that fails to preview does not
               ' interrupt browsing.
               CodeSite.TraceError(ex.ToString)
           End Try
       End Sub

	''' <summary>
	''' Opens the report manager's page setup dialog with the application window as owner. Errors
	''' are shown to the user, and the COM object is released either way.
	''' </summary>
	Private Sub LaunchPageSetupDialog()
		Dim objReporter As AgtReportManager.CAgtReportManager
		objReporter = New AgtReportManager.CAgtReportManager
		Try
			objReporter.Initialize(Nothing, appContext.Registry)
			objReporter.PageSetup(appContext.hWnd)
		Catch ex As Exception
			ShowError(ex)
		Finally
			If objReporter IsNot Nothing AndAlso IsComObject(objReporter) Then FinalReleaseComObject(objReporter)
		End Try
	End Sub

       ''' <summary>
       ''' Export runs in a fixed order: Init the callback, create the exporter, Initialize it, show
       ''' its dialog, then DoExport. Each step runs only if the one before it succeeded.
       ''' </summary>
       Private Sub LaunchExportDialog()
           ' Export() can have different assay/dc objects if the TabId changes from one type to another
           ' Therefore, cache the assay during Export
           Dim vespucciDC As IAgtVespucciDC = CType(CurrentAssay, IAgtVespucciDC)
           If vespucciDC Is Nothing Then
               CodeSite.TraceError("This situation can never arise", TraceFlags.VespucciObjects)
               Exit Sub
           End If

           Try
               Dim exportCallback As New Export
               Dim exporter As AgtCellularExport.IAgtExport
               Dim exporterCallback As AgtCellularExport.IAgtExportCallback
               Dim lRetVal As Boolean

               'following line added to init exporter callback class
               exportCallback.Init(vespucciDC, uiContainer, appContext, appContext.UIFWInteraction)


               exporter = Nothing
               Try
                   ' Only the CA and MO chipset types have an exporter. For any other type,
                   ' exporter stays Nothing and nothing is shown.
                   If vespucciDC.Chipset.Type = TypeConstants.TYPE_CA Then
                       exporter = New AgtCellularExport.CAgtCellularExport
                   ElseIf vespucciDC.Chipset.Type = TypeConstants.TYPE_MO Then
                       exporter = New AgtMolecularExport.CAgtMolecularExport
                   End If

                   ' Analysis progress is turned off for the whole export and turned on again in
                   ' the outer Finally, even when the export throws.
                   If Not (mclsAnalysisProgress Is Nothing) Then
                       mclsAnalysisProgress.Disable = True
                   End If

                   If Not exporter Is Nothing Then
                       exporterCallback = exportCallback
                       ' The window handle passed in is the handle of this control.
                       lRetVal = exporter.Initialize(exporterCallback, appContext, vespucciDC, Me.Handle.ToInt32)
                       exportCallback = exporterCallback

                       ' DoExport runs only if Initialize returned True and ShowExportDialog
                       ' returned True. Cancelling the dialog therefore exports nothing.
                       If lRetVal Then
                           If exporter.ShowExportDialog Then
                               exporter.DoExport()
                           End If
                       End If
                   End If
               Finally
                   If exporter IsNot Nothing AndAlso IsComObject(exporter) Then FinalReleaseComObject(exporter)
               End Try
           Finally
               ' This runs after the exporter's COM object has been released by the inner Finally.
               If Not (mclsAnalysisProgress Is Nothing) Then
                   mclsAnalysisProgress.Disable = False
               End If
           End Try
       End Sub

#End Region

#Region "Data Context Tree"

	''' <summary>
	''' True for the result summary and chart tabs, which show a single sample rather than a whole
	''' file.
	''' </summary>
	Private ReadOnly Property IsSingleSampleTab() As Boolean
		Get
			Return (Me.currentTabId = AssayView.eResultSum) Or _
			 (Me.currentTabId = AssayView.eChartCtrl) Or _
			 (Me.currentTabId = AssayView.eChartCtrl) Or _
			 (Me.currentTabId = AssayView.eResultSum)
		End Get
	End Property

	''' <summary>
	''' Does nothing unless this control is the current context. When the tab actually changes, it
	''' tells the UI framework and fixes the tree selection. On every call it then invokes the tab's
	''' UI component and refreshes the chip image and document state.
	''' </summary>
	Private Sub ShowTabForSelectedFile(ByVal tabId As Integer)
		If Not isCurrentContext Then
			Return
		End If

		' The result summary shows a single sample, so a selection of several nodes is cut down to
		' the focused node.
		If tabId = AssayView.eResultSum And DataContextTree.Selection.Count > 1 Then
			SelectNode(DataContextTree.FocusedNode)
		End If

		If Me.currentTabId <> tabId Then
			Me.currentTabId = tabId

			If IsSingleSampleTab Then
				' Remembers the last single-sample tab so it can be chosen again later.
				Me.lastSelectedSampleTabId = tabId
			End If

			Dim arguments As System.Array
			arguments = Array.CreateInstance(GetType(Object), 1)

			' The framework receives the tab id as a Short in a one-element object array.
			arguments(0) = CShort(Me.currentTabId)
               uiFramework.Update(ApplicationConstants.EventTypes.eUIFW_EVENT_SET_CURRENT_TAB, arguments)

               If IsSingleSampleTab Then
                   ' If the focused node is not at tree level 2, it selects the child of the
                   ' current file whose key matches ActiveSampleKey. When none matches, it falls
                   ' back to the file's first child.
                   If DataContextTree.FocusedNode.Level <> 2 Then
                       Dim node As DevExpress.XtraTreeList.Nodes.TreeListNode = CurrentFileNode.Nodes(0)

                       Dim child As DevExpress.XtraTreeList.Nodes.TreeListNode
                       For Each child In CurrentFileNode.Nodes
                           If child.Key = CurrentFileNode.ActiveSampleKey Then
                               node = child
                               Exit For
                           End If
                       Next child

                       SelectNode(node)
                   End If
               Else
                   ' Selecting the file node would otherwise fire the selection handler again and
                   ' start another tab update.
                   Using New TemporaryEventDisabler(DataContextTree, Me)
                       SelectNode(CurrentFileNode)
                   End Using
               End If
           End If

		' This runs even when the tab did not change, so calling with the same id refreshes the
		' component, the chip image and the context bar.
		InvokeUIComp(TabIdToProgId(Me.currentTabId))
		UpdateChipImageForNode()
		UpdateDocStateInContextBar()
	End Sub

	''' <summary>
	''' Starts a properties transaction only when the container has none running. Nested callers
	''' therefore share the outer transaction instead of opening a second one.
	''' </summary>
	Private Sub BeginTransaction(ByRef dataContainer As AgtDataContainer.IAgtVespucciDC, ByRef transaction As Transaction)
		If Not (dataContainer.TransactionStarted(DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT)) Then
			transaction.Begin(dataContainer, DC_TRANSACTION_TYPE.DC_TRANS_PROPS_BIT, appContext.IsSecureMode)
		End If
	End Sub

	''' <summary>
	''' Sends two SetState updates: audit dirty set to False, then UI dirty set to True. The same
	''' two-slot array is refilled before each call.
	''' </summary>
	Private Sub ResetDirtyTabs()
		Dim args As System.Array
		args = Array.CreateInstance(GetType(Object), 2)

		args(0) = ApplicationConstants.eDirtyTab_Audit
		args(1) = False
		appContext.Update(cookie, ApplicationConstants.eUIFW_SetState, args)
		args(0) = ApplicationConstants.eDirtyTab_UI
		args(1) = True
		appContext.Update(cookie, ApplicationConstants.eUIFW_SetState, args)
	End Sub

	Partial Private Class TemporaryEventDisabler
		Implements IDisposable

		Private tree As DevExpress.XtraTreeList.TreeList
		Private context As CtrlDataContext

		''' <summary>
		''' Nesting depth shared by every instance. With two nested disablers the count goes 1
		''' (handler removed), 2, then 1, then 0 (handler added again).
		''' </summary>
		Private Shared counter As Integer

		''' <summary>
		''' Unhooks the tree's selection handler from the context; nested disablers only count, so
		''' the outermost one decides.
		''' </summary>
		Public Sub New(ByVal treeList As DevExpress.XtraTreeList.TreeList, ByVal owner As CtrlDataContext)
			tree = treeList
			context = owner
			counter += 1
			If counter = 1 Then RemoveHandler tree.SelectionChanged, AddressOf context.DataContextTree_SelectionChanged
		End Sub

		''' <summary>
		''' The last disabler to end hooks the selection handler up again.
		''' </summary>
		Protected Overrides Sub Finalize()
			counter -= 1
			If counter = 0 Then AddHandler tree.SelectionChanged, AddressOf context.DataContextTree_SelectionChanged
			MyBase.Finalize()
		End Sub

		''' <summary>
		''' Calls Finalize directly so the count drops at the end of the Using block.
		''' SuppressFinalize stops the garbage collector from running it a second time.
		''' </summary>
		Public Sub Dispose() Implements IDisposable.Dispose
			Finalize()
			GC.SuppressFinalize(Me)
		End Sub

	End Class

#End Region

End Class

''' <summary>
''' Callback object handed to the exporter. Init must run before the exporter calls any member,
''' because each member uses the fields that Init sets.
''' </summary>
Class Export
	Implements AgtCellularExport.IAgtExportCallback


	Private mdc As AgtDataContainer.IAgtVespucciDC

	Private mifcAgtUIContainer As AgtUIFramework.IAgtUIContainer
	Private mifcAgtAppContext As AgtUIFramework.IAgtAppContext
	Private mifcAgtUIFWInteraction As AgtUIFramework.IAgtUIFWInteraction
	Private mifcAgtLogObject As AgtLogObject.IEventLog

	''' <summary>
	''' Stores the container, UI objects and interaction object, and takes the log object from the
	''' application context.
	''' </summary>
	Friend Sub Init(ByVal dc As AgtDataContainer.IAgtVespucciDC, ByVal ifcAgtUIContainer As AgtUIFramework.IAgtUIContainer, ByVal ifcAgtAppContext As AgtUIFramework.IAgtAppContext, ByVal ifcAgtUIFWInteraction As AgtUIFramework.IAgtUIFWInteraction)
		mdc = dc
		mifcAgtUIContainer = ifcAgtUIContainer
		mifcAgtAppContext = ifcAgtAppContext
		mifcAgtLogObject = mifcAgtAppContext.Log
		mifcAgtUIFWInteraction = ifcAgtUIFWInteraction
	End Sub

	''' <summary>
	''' Each entry is logged as an audit event from a generic source, tagged "Export". All goes to
	''' the chipset's logbook. LogBook goes only to the system logbook. Method goes to the chipset's
	''' logbook with LogBookNone. Any other value logs nothing.
	''' </summary>
	Private Sub LogEvent(ByVal strDescription As String, Optional ByVal intLogType As Short = ApplicationConstants.eLogBook_All) Implements AgtCellularExport.IAgtExportCallback.LogEvent
		If intLogType = ApplicationConstants.eLogBook_All Then
			mifcAgtLogObject.AddLogItem(strDescription, , , "Export", AgtSaveResultsDB.eventTypes.eventTypeAudit, , AgtSaveResultsDB.eventSources.eventGeneric, , mdc.Chipset.LogBook)
		ElseIf intLogType = ApplicationConstants.eLogBook_LogBook Then
			mifcAgtLogObject.AddLogItem(strDescription, , , "Export", AgtSaveResultsDB.eventTypes.eventTypeAudit, , AgtSaveResultsDB.eventSources.eventGeneric, , , AgtLogObject.LogBook.SystemLogBook)
		ElseIf intLogType = ApplicationConstants.eLogBook_Method Then
			mifcAgtLogObject.AddLogItem(strDescription, , , "Export", AgtSaveResultsDB.eventTypes.eventTypeAudit, , AgtSaveResultsDB.eventSources.eventGeneric, , mdc.Chipset.LogBook, AgtLogObject.LogBook.LogBookNone)
		End If
	End Sub

	''' <summary>
	''' Updates the status text and progress bar. When Value reaches max, the bar goes back to 0 and
	''' the text is cleared.
	''' </summary>
	Private Sub ProgressTask(ByVal Value As Integer, ByVal max As Integer) Implements AgtCellularExport.IAgtExportCallback.ProgressTask
		With mifcAgtUIFWInteraction
			.StatusBar.Text = "Exporting Data ..."
			.ProgressBar.Max = max
			.ProgressBar.Value = Value
			If Value = max Then 'Temporary Solution
				.ProgressBar.Value = 0
				.StatusBar.Text = ""
			End If
		End With
		' Pumps pending window messages so the bar repaints during a long export. Other UI events
		' can also run here.
		System.Windows.Forms.Application.DoEvents()
	End Sub

	''' <summary>
	''' Walks the images in order and collects each run of the same type into a group. When the type
	''' changes, or at the last entry, the group is sent with the export-images event to the UI
	''' component for that type. An empty input only changes the cursor and restores it.
	''' </summary>
	Private Sub SaveImages(ByRef typImgStruct As System.Array) Implements AgtCellularExport.IAgtExportCallback.SaveImages
		Dim Events As System.Array
		Dim Arguments As System.Array
		Dim arrTypeImg() As AgtCellularExport.ExportImageStructure
		Dim arrImgWorkFlow() As Object
		Dim intYVectorSize As Integer
		Dim imgWorkFlow As Integer
		Dim intTypeImgCount As Integer 

		Try
			' Shows the save/cancel cursor until the Finally restores it.
			mifcAgtAppContext.Update(NULL_IFW_PTR, ApplicationConstants.eUIFW_SaveCancelCursor)

			' Events and Arguments are one-based, so their only slot is index 1.
			Events = CreateOneBasedArray(GetType(Integer), 1)
			Arguments = CreateOneBasedArray(GetType(Object), 1)
			imgWorkFlow = 0

			Events(1) = ApplicationConstants.EventTypes.eUIFW_EVENT_EXPORT_IMAGES

			intYVectorSize = 0
               ' Example for types Dot, Dot, Epg, Flu: the two dotplots are sent together, then
               ' the electropherogram is held back. At the last entry it is sent paired with the
               ' fluorogram as {Epg, Flu}.
               For intTypeImgCount = 0 To typImgStruct.Length - 1
                   ReDim Preserve arrTypeImg(intYVectorSize)
                   arrTypeImg(intYVectorSize) = typImgStruct(intTypeImgCount)
                   intYVectorSize += 1
                   ' The last entry ends the final group. Here an empty array fills a missing
                   ' slot, where earlier groups use Nothing.
                   If intTypeImgCount = typImgStruct.Length - 1 Then

					If arrTypeImg(0).eImageType = AgtCellularExport.enumExportImageType.eExportImageFluorogram Then

						If imgWorkFlow < 1 Then
							' The electropherogram component always gets two slots:
							' electropherograms in slot 0 and fluorograms in slot 1. A fluorogram
							' with no electropherogram held before it gets an empty slot 0.
							arrImgWorkFlow = New Object() {Array.CreateInstance(GetType(Object), 0), CopyArray(arrTypeImg)}
						Else
							ReDim Preserve arrImgWorkFlow(imgWorkFlow)                          'This is to assign epg image to its corresponding dotplot image
							arrImgWorkFlow(imgWorkFlow) = CopyArray(arrTypeImg)                 'This is to assign epg image to its corresponding dotplot image
						End If

					ElseIf arrTypeImg(0).eImageType = AgtCellularExport.enumExportImageType.eExportImageElectropherogram Then

						arrImgWorkFlow = New Object() {CopyArray(arrTypeImg), Array.CreateInstance(GetType(Object), 0)}

					Else
						ReDim Preserve arrImgWorkFlow(imgWorkFlow)
						arrImgWorkFlow(imgWorkFlow) = CopyArray(arrTypeImg)

					End If

					Arguments(1) = CopyArray(arrImgWorkFlow)

					Select Case arrTypeImg(0).eImageType

						Case AgtCellularExport.enumExportImageType.eExportImageDotplot
							InvokeUIComp("agtuicompdotplot.agtdotplot", Events, Arguments)
						Case AgtCellularExport.enumExportImageType.eExportImageHistogram
							InvokeUIComp("agtuicomphistogram.agthistogram", Events, Arguments)
						Case AgtCellularExport.enumExportImageType.eExportImageGel
							InvokeUIComp("agtuicompgelcontrol.agtuicompgel", Events, Arguments)
						Case AgtCellularExport.enumExportImageType.eExportImageElectropherogram
							InvokeUIComp("agtuicompelectropherogram.agtuicompepg", Events, Arguments)
						Case AgtCellularExport.enumExportImageType.eExportImageFluorogram
							InvokeUIComp("agtuicompelectropherogram.agtuicompepg", Events, Arguments)
						Case Else
					End Select
				Else
                       ' The next entry exists here because this is not the last entry. A change
                       ' of type ends the current group.
                       If typImgStruct(intTypeImgCount).eImageType <> typImgStruct(intTypeImgCount + 1).eImageType Then
						If arrTypeImg(0).eImageType = AgtCellularExport.enumExportImageType.eExportImageFluorogram Then
							If imgWorkFlow < 1 Then
								arrImgWorkFlow = New Object() {Nothing, CopyArray(arrTypeImg)}
							Else
								ReDim Preserve arrImgWorkFlow(imgWorkFlow)
								arrImgWorkFlow(imgWorkFlow) = CopyArray(arrTypeImg)
								imgWorkFlow += 1
							End If

						ElseIf arrTypeImg(0).eImageType = AgtCellularExport.enumExportImageType.eExportImageElectropherogram Then
							' An electropherogram followed by a fluorogram is stored at
							' imgWorkFlow and counted, so the fluorogram group lands in slot 1
							' beside it.
							If typImgStruct(intTypeImgCount + 1).eImageType <> AgtCellularExport.enumExportImageType.eExportImageFluorogram Then
								arrImgWorkFlow = New Object() {CopyArray(arrTypeImg), Nothing}
							Else
								ReDim Preserve arrImgWorkFlow(imgWorkFlow)
								arrImgWorkFlow(imgWorkFlow) = CopyArray(arrTypeImg)
								imgWorkFlow += 1
							End If
						Else
							ReDim Preserve arrImgWorkFlow(imgWorkFlow)
							arrImgWorkFlow(imgWorkFlow) = CopyArray(arrTypeImg)
							imgWorkFlow += 1
						End If

						Select Case arrTypeImg(0).eImageType
							Case AgtCellularExport.enumExportImageType.eExportImageDotplot
                                   Arguments(1) = CopyArray(arrImgWorkFlow)
                                   InvokeUIComp("agtuicompdotplot.agtdotplot", Events, Arguments)
								' After each send the workflow array shrinks to a single empty
								' slot and the counter restarts at 0. Types not handled here are
								' neither sent nor cleared, so they stay ahead of the next group.
								imgWorkFlow = 0
								ReDim arrImgWorkFlow(imgWorkFlow)
							Case AgtCellularExport.enumExportImageType.eExportImageHistogram
                                   Arguments(1) = CopyArray(arrImgWorkFlow)
                                   InvokeUIComp("agtuicomphistogram.agthistogram", Events, Arguments)
								imgWorkFlow = 0
								ReDim arrImgWorkFlow(imgWorkFlow)
							Case AgtCellularExport.enumExportImageType.eExportImageGel
                                   Arguments(1) = CopyArray(arrImgWorkFlow)
                                   InvokeUIComp("agtuicompgelcontrol.agtuicompgel", Events, Arguments)
								imgWorkFlow = 0
								ReDim arrImgWorkFlow(imgWorkFlow)
							Case AgtCellularExport.enumExportImageType.eExportImageElectropherogram
								' The electropherogram is held when the next group is a
								' fluorogram. The fluorogram case sends both together.
								If typImgStruct(intTypeImgCount + 1).eImageType <> AgtCellularExport.enumExportImageType.eExportImageFluorogram Then
                                       Arguments(1) = CopyArray(arrImgWorkFlow)
                                       InvokeUIComp("agtuicompelectropherogram.agtuicompepg", Events, Arguments)
									imgWorkFlow = 0
									ReDim arrImgWorkFlow(imgWorkFlow)
								End If
							Case AgtCellularExport.enumExportImageType.eExportImageFluorogram
                                   Arguments(1) = CopyArray(arrImgWorkFlow)
                                   InvokeUIComp("agtuicompelectropherogram.agtuicompepg", Events, Arguments)
								imgWorkFlow = 0
								ReDim arrImgWorkFlow(imgWorkFlow)
							Case Else
						End Select
						' The next group starts again at index 0.
						intYVectorSize = 0
						ReDim arrTypeImg(intYVectorSize)
					End If
				End If
			Next
		Finally
			' The cursor is restored even when a UI component throws.
			mifcAgtAppContext.Update(NULL_IFW_PTR, ApplicationConstants.eUIFW_RestoreCursor)
		End Try

	End Sub

	''' <summary>
	''' Builds a one-dimensional array with lower bound 1 and the given length. A length of 1 gives
	''' an array whose only valid index is 1.
	''' </summary>
	Private Shared Function CreateOneBasedArray(ByVal elementType As Type, ByVal length As Integer) As System.Array
		Dim lowerBounds As System.Array
		Dim orderedLengths As System.Array

		lowerBounds = Array.CreateInstance(GetType(Integer), 1)
		lowerBounds(0) = 1

		orderedLengths = Array.CreateInstance(GetType(Integer), 1)
		orderedLengths(0) = length

		Return Array.CreateInstance(elementType, orderedLengths, lowerBounds)
	End Function

	''' <summary>
	''' Invokes the component as an export-type UI component. An ArgumentException is swallowed, so
	''' that group is skipped. Other exceptions reach SaveImages, where the cursor is restored.
	''' </summary>
	Private Sub InvokeUIComp(ByVal progId As String, ByRef events As System.Array, ByRef arguments As System.Array)
		Try
			mifcAgtUIContainer.InvokeUIComp(progId, events, arguments, AgtUIFramework.AgtUIContainerTypes.eAgtUICompType_Export)
		Catch ex As System.ArgumentException
               'Events and handlers do not match
           End Try
	End Sub

End Class
