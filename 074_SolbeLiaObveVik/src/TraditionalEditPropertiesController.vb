' Controller for the properties-editing mode. It keeps selection and document events off until the
' mode is activated, registers mode-change, apply, cancel and select-active-document commands, and
' reacts to changes in the selection and uncommitted-change collections. The main selection box in
' the user interface is looked up by name on each use. Apply and cancel switch it on before they
' run and, once they succeed, switch it off and restore its stored prompt. The nested cancel
' command records when it is mid-cancel so the controller's selection handler skips its work
' during a revert, and the select-active-document command disables cancel while it changes the
' selection.
Imports SolbeLia.Cad
Imports SolbeLia.Cad.Proxies
Imports SolbeLia.ObveVik.Controllers
Imports SolbeLia.ObveVik.Resources
Imports SolbeLia.Interfaces
Imports SolbeLia.Library
Imports SolbeLia.Scripting
Imports SolbeLia.Wpf
Imports SolbeLia.Wpf.Controls
Imports SolbeLia.Wpf.Icons
Imports System.Windows
Imports System.Windows.Controls
Imports System.Diagnostics
Imports SolbeLia.Wpf.Helpers
Imports System.Collections.Specialized

Public Class TraditionalEditPropertiesController
	Inherits ResourceController

#Region "Private Methods"

	''' <summary>
	''' Unlike the methods that only set the box's message, there is no check for Nothing here, so
	''' the user interface must contain a box named MainSelectionBox.
	''' </summary>
	Private Sub ActivateMainSelectionBox()
		Dim container As ContentControl = Me.ResourceContainer.UserInterface
		Me.GetMainSelectionBox.IsActivated = True
	End Sub

	Private Sub DeactivateMainSelectionBox()
		GetMainSelectionBox.IsActivated = False
	End Sub

	''' <summary>
	''' Searches the container's current user-interface content by name on every call rather than
	''' caching the element, so it always reflects the content shown now; callers that set the
	''' message check the result for Nothing before using it.
	''' </summary>
	Private Function GetMainSelectionBox() As SelectionBox
		Dim container As ContentControl = Me.ResourceContainer.UserInterface
		Return ElementFinder.GetFrameworkElementByName(container, "MainSelectionBox")
	End Function

#End Region

#Region "Public Properties"

	''' <summary>
	''' Prompt that is put back into the main selection box after apply, cancel or deactivation; it
	''' is set once in Initialize.
	''' </summary>
	Protected Friend ReadOnly Property MainSelectionBoxMessage() As String
		Get
			Return _mainSelectionBoxMessage
		End Get
	End Property
#End Region

#Region "Construstor"

	Public Sub New(ByVal resources As ResourceContainer, ByVal modeId As String)
		MyBase.New(resources, modeId)
	End Sub

#End Region

#Region "Private Variables"
	Private _mainSelectionBoxMessage As String
	''' <summary>
	''' Exposed through SelectionsChanging, which CancelCommand checks before it starts a cancel.
	''' </summary>
	Private _selectionsChanging As Boolean = False
#End Region


#Region "Override Methods"
	Protected Overrides Sub Initialize()
		MyBase.Initialize()

		' Selection and active-document events stay off between initialization and activation;
		' Activate turns both back on.
		Me.SelectionProvider.IsEnabled = False
		Me.ActiveDocumentService.RaiseEvents = False

		' Terminate removes both subscriptions using the same method references; any other
		' reference would leave these handlers attached.
		AddHandler Me.SelectedItemProxy.Selections.CollectionChanged, AddressOf SelectionsChangedHandler
		AddHandler Documents.UncommittedChanges.CollectionChanged, AddressOf Me.UncommittedChangesCountChanged
		_mainSelectionBoxMessage = "Click to activate."
	End Sub

	Public Overrides Sub Terminate()
		' Handlers are detached before the base termination runs.
		RemoveHandler Me.SelectedItemProxy.Selections.CollectionChanged, AddressOf SelectionsChangedHandler
		RemoveHandler Documents.UncommittedChanges.CollectionChanged, AddressOf Me.UncommittedChangesCountChanged
		MyBase.Terminate()
	End Sub

	Protected Overrides Sub Activate()
		MyBase.Activate()
		Me.SelectionProvider.IsEnabled = True
		Me.ActiveDocumentService.RaiseEvents = True
	End Sub

	Protected Overrides Sub Disactivate()
		MyBase.Disactivate()
	End Sub

#End Region

#Region "Experimental Handle Selection Change Methods"
	''' <summary>
	''' Disables cancel while a selection is being changed from code; HandleSelectionsChanged turns
	''' it back on. Only the first CancelCommand found in Commands is affected, and nothing happens
	''' if there are no commands or no cancel command.
	''' </summary>
	Public Sub HandleSelectionsChanging()
		If Me.Commands Is Nothing Then Return
		Dim cancelCmd = Me.Commands.Where(Function(cmd) TypeOf cmd Is CancelCommand).FirstOrDefault
		If cancelCmd IsNot Nothing Then
			cancelCmd.CanExecute = False
		End If
	End Sub

	''' <summary>
	''' Sets CanExecute to True whatever its state was before HandleSelectionsChanging ran.
	''' </summary>
	Public Sub HandleSelectionsChanged()
		If Me.Commands Is Nothing Then Return
		Dim cancelCmd = Me.Commands.Where(Function(cmd) TypeOf cmd Is CancelCommand).FirstOrDefault
		If cancelCmd IsNot Nothing Then
			cancelCmd.CanExecute = True
		End If
	End Sub
#End Region

#Region "Commands"


	Protected Overrides Sub InitializeCommands()
		MyBase.InitializeCommands()

		Dim modePropertiesCmd As PropertiesModeCommand = New PropertiesModeCommand(Me)
		Dim modePropertiesInTableCmd As PropertiesInTableModeCommand = New PropertiesInTableModeCommand(Me)
		Dim modePrintCmd As PrintModeCommand = New PrintModeCommand(Me)
		Dim copyModeCmd As CopyModeCommand = New CopyModeCommand(Me)
		Dim noneModeCmd As NoneModeCommand = New NoneModeCommand(Me)
		' The properties-mode switch starts disabled, which matches the Name "Properties" that
		' this mode reports; the other four mode switches start enabled.
		modePropertiesCmd.CanExecute = False
		modePropertiesInTableCmd.CanExecute = True
		modePrintCmd.CanExecute = True
		copyModeCmd.CanExecute = True
		noneModeCmd.CanExecute = True

		Me.ModeChangeCommands.Add(modePropertiesCmd)
		Me.ModeChangeCommands.Add(modePropertiesInTableCmd)
		Me.ModeChangeCommands.Add(modePrintCmd)
		Me.ModeChangeCommands.Add(copyModeCmd)
		Me.ModeChangeCommands.Add(noneModeCmd)

		' Apply and cancel are the nested subclasses below, so each one switches the main
		' selection box on and off around the base commit or revert.
		Me.Commands.Add(New ApplyCommand(Me))
		Dim cancelCmd As CancelCommand = New CancelCommand(Me)
		Me.Commands.Add(cancelCmd)

		Me.ModeSpecificCommands.Add(New SelectActiveDocumentCommand(Me))

	End Sub

	Private Sub UncommittedChangesCountChanged(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
		' The container message is cleared only when the last uncommitted change is gone; adds and
		' partial removals leave any message in place.
		If Documents.UncommittedChanges.Count = 0 Then
			Me.ResourceContainer.Message = Nothing
		End If
	End Sub

#Region "ApplyCommand Class"
	Private Class ApplyCommand
		Inherits ResourceController.ApplyCommand

		Friend Sub New(ByVal controller As ResourceController)
			MyBase.New(controller)
		End Sub

		''' <summary>
		''' Activates the main selection box before the base apply. A failure is shown with its
		''' stack trace and then rethrown, so the caller still receives it.
		''' </summary>
		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			Try
				CType(Me.Controller, TraditionalEditPropertiesController).ActivateMainSelectionBox()
				MyBase.DoExecute(parameter)
			Catch ex As Exception
				MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
				Throw ex
			End Try
		End Sub

		''' <summary>
		''' The prompt is restored and the box deactivated only when the base reports committed
		''' changes; if nothing was committed, the box stays active.
		''' </summary>
		Protected Overrides Sub OnExecuted(ByVal changesCommitted As Boolean)
			Try

				MyBase.OnExecuted(changesCommitted)
				If changesCommitted Then
					Dim mainSB As SelectionBox = CType(Me.Controller, TraditionalEditPropertiesController).GetMainSelectionBox
					If mainSB IsNot Nothing Then
						mainSB.Message = CType(Me.Controller, TraditionalEditPropertiesController).MainSelectionBoxMessage
					End If
					CType(Me.Controller, TraditionalEditPropertiesController).DeactivateMainSelectionBox()
				End If
			Catch ex As Exception
				MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)
				Throw ex
			End Try
		End Sub

	End Class
#End Region

#Region "CancelCommand Class"
	Private Class CancelCommand
		Inherits ResourceController.CancelCommand

		Friend Sub New(ByVal controller As ResourceController)
			MyBase.New(controller)
		End Sub

		''' <summary>
		''' Proxy subscribed to in AddHandlers; it is kept so RemoveHandlers detaches from that same
		''' instance.
		''' </summary>
		Private _selectedItemProxy As Cad.Proxies.SelectedItemProxy
		''' <summary>
		''' True only while DoExecute is running the base cancel. The controller's selection handler
		''' reads it through IsCanceling so that selection changes caused by the revert are ignored.
		''' </summary>
		Private _isCanceling As Boolean = False

		Protected Overrides Sub AddHandlers()
			MyBase.AddHandlers()

			' The resource may be absent or of another type; in that case no selection handler is
			' attached, and RemoveHandlers skips detaching one.
			Dim proxy As Cad.Proxies.SelectedItemProxy = TryCast(Me.Controller.ResourceContainer.Resources.Item("SelectedItemProxy"), Cad.Proxies.SelectedItemProxy)
			If proxy IsNot Nothing Then
				Me._selectedItemProxy = proxy
				AddHandler Me._selectedItemProxy.Selections.CollectionChanged, AddressOf Me.SelectionsChangedHandler
			End If

			' Update selection box display 
			Dim ui As TraditionalEditPropertiesUserInterface = Me.Controller.ResourceContainer.UserInterface
			' The user interface must be a TraditionalEditPropertiesUserInterface; the implicit
			' conversion above throws for any other type.
			AddHandler ui.MainSelectionBoxActivated, AddressOf Me.MainSelectionBox_Activated
			AddHandler ui.MainSelectionBoxDeactivated, AddressOf Me.MainSelectionBox_Deactivated
		End Sub

		Protected Overrides Sub RemoveHandlers()
			MyBase.RemoveHandlers()
			If Not Me._selectedItemProxy Is Nothing Then
				RemoveHandler Me._selectedItemProxy.Selections.CollectionChanged, AddressOf Me.SelectionsChangedHandler
			End If

			Dim ui As TraditionalEditPropertiesUserInterface = Me.Controller.ResourceContainer.UserInterface
			RemoveHandler ui.MainSelectionBoxActivated, AddressOf Me.MainSelectionBox_Activated
			RemoveHandler ui.MainSelectionBoxDeactivated, AddressOf Me.MainSelectionBox_Deactivated
		End Sub

		Public ReadOnly Property IsCanceling() As Boolean
			Get
				Return Me._isCanceling
			End Get
		End Property

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			' Does nothing while the controller reports that selections are changing. The
			' _isCanceling flag surrounds the base cancel so the controller's script handler stays
			' quiet during the revert.
			If CType(Me.Controller, TraditionalEditPropertiesController).SelectionsChanging Then Return
			Me._isCanceling = True
			CType(Me.Controller, TraditionalEditPropertiesController).ActivateMainSelectionBox()
			Try
				MyBase.DoExecute(parameter)
			Catch ex As InvalidOperationException
				Me._isCanceling = False
				Return
			Catch
				Me._isCanceling = False
				Throw
			End Try
			Dim mainSB As SelectionBox = CType(Me.Controller, TraditionalEditPropertiesController).GetMainSelectionBox
			If mainSB IsNot Nothing Then
				mainSB.Message = CType(Me.Controller, TraditionalEditPropertiesController).MainSelectionBoxMessage
			End If

			CType(Me.Controller, TraditionalEditPropertiesController).DeactivateMainSelectionBox()
			' After a successful cancel, the command stays disabled until a selection is added or
			' the box is activated again.
			Me.CanExecute = False
			Me._isCanceling = False
		End Sub

		''' <summary>
		''' Ignores uncommitted-change notifications, so this command's CanExecute depends only on
		''' selection adds and on the box's activation state.
		''' </summary>
		Protected Overrides Sub OnUnCommittedChangesChanged()
			Return 
		End Sub


		Private Sub SelectionsChangedHandler(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
			' Only Add actions enable cancel; Remove, Reset, Replace and Move leave CanExecute
			' unchanged.
			Select Case e.Action
				Case NotifyCollectionChangedAction.Add
					Me.CanExecute = True
			End Select
		End Sub

		''' <summary>
		''' Activation enables cancel and blanks the prompt; deactivation below does the reverse and
		''' restores the stored prompt.
		''' </summary>
		Private Sub MainSelectionBox_Activated(ByVal sender As Object, ByVal e As EventArgs)
			Me.CanExecute = True
			Dim mainSB As SelectionBox = CType(Me.Controller, TraditionalEditPropertiesController).GetMainSelectionBox
			If mainSB IsNot Nothing Then
				mainSB.Message = ""
			End If
		End Sub

		Private Sub MainSelectionBox_Deactivated(ByVal sender As Object, ByVal e As EventArgs)
			Me.CanExecute = False
			Dim mainSB As SelectionBox = CType(Me.Controller, TraditionalEditPropertiesController).GetMainSelectionBox
			If mainSB IsNot Nothing Then
				mainSB.Message = CType(Me.Controller, TraditionalEditPropertiesController).MainSelectionBoxMessage
			End If
		End Sub
	End Class
#End Region

	Public Class SelectActiveDocumentCommand
		Inherits DocumentCommandBase

		Friend Sub New(ByVal controller As ResourceController)
			MyBase.New(controller, "Select Active Document", "Select Active Document", New PartIcon)
			Me.CanExecute = True
		End Sub

		Protected Overrides Sub AddHandlers()
			MyBase.AddHandlers()
		End Sub

		Protected Overrides Sub RemoveHandlers()
			MyBase.RemoveHandlers()
		End Sub

		Protected Overrides Sub DoExecute(ByVal parameter As Object)
			' After the base execution, document events are turned back on. If a document is
			' active, the current selection is cleared and the top-level document is selected
			' instead.
			MyBase.DoExecute(parameter)
			If Not Me.Controller Is Nothing AndAlso Not Me.Controller.ResourceContainer Is Nothing AndAlso Not Me.ActiveDocumentService Is Nothing Then

				Me.ActiveDocumentService.RaiseEvents = True

				Dim activeDocumentName = Me.ActiveDocumentService.ActiveDocumentName
				If Not String.IsNullOrEmpty(activeDocumentName) Then
					CType(Me.Controller, TraditionalEditPropertiesController).ActivateMainSelectionBox()
					' Cancel is disabled before the selection change and re-enabled in Finally, so
					' it returns even when selecting throws.
					CType(Me.Controller, TraditionalEditPropertiesController).HandleSelectionsChanging()
					Try
						Dim provider As ISelectionProvider = TryCast(Me.Controller.ResourceContainer.Resources.Item("SelectionProvider"), ISelectionProvider)
						If provider IsNot Nothing Then
							' The provider is enabled here because Initialize leaves it disabled
							' until activation.
							provider.IsEnabled = True
							Trace.WriteLine("Selecting top level document: " & activeDocumentName)
							provider.Selections.Clear()
							provider.SelectTopLevelDocument()
						End If
					Catch ex As ObjectDisposedException
						If CType(Me.Controller, TraditionalEditPropertiesController).IsTerminated Then
							Trace.WriteLine("Parent controller has been terminated.")
							Trace.WriteLine(ex.Message)
						Else
							Throw ex
						End If
					Finally
						CType(Me.Controller, TraditionalEditPropertiesController).HandleSelectionsChanged()
					End Try
				Else
					' A null or empty active document name means there is nothing to select, so
					' the user is told instead.
					MessageBox.Show("No documents currently open.")
				End If
			End If
		End Sub

		''' <summary>
		''' Enables the command only when a document name is active and the provider holds zero
		''' selections. For example, an active name with 2 items selected gives False. If the
		''' provider resource is missing, CanExecute is left as it was.
		''' </summary>
		Private Sub UpdateCanExecute()

			Dim selProv As ISelectionProvider = TryCast(Me.Controller.ResourceContainer.Resources.Item("SelectionProvider"), ISelectionProvider)
			If Not selProv Is Nothing Then
				Dim f = Me.ActiveDocumentService.ActiveDocumentName
				If Not String.IsNullOrEmpty(f) AndAlso selProv.SelectionCount = 0 Then
					Me.CanExecute = True
				Else
					Me.CanExecute = False
				End If
			End If

		End Sub

		Private Sub ModelChanged(ByVal sender As Object, ByVal e As EventArgs)
			UpdateCanExecute()
		End Sub
	End Class
#End Region

#Region "Event has changed now polled in events"

	Public ReadOnly Property SelectionsChanging() As Boolean
		Get
			Return Me._selectionsChanging
		End Get
	End Property

	Protected Sub OnSelectionsChanged()
	End Sub

	Protected Overrides Sub OnSelectionsChanging()

	End Sub

	''' <summary>
	''' Runs on every change to the proxy's selections and returns at once while the cancel command
	''' is reverting. Otherwise it resets the default menu file names and query parameter values.
	''' When a ScriptHost resource exists, at least one item is selected and the host has an
	''' implementation, it then invokes Selections_Changed once, but only if the host lists a method
	''' with that name (case-insensitive, current culture).
	''' </summary>
	Private Sub SelectionsChangedHandler(ByVal sender As Object, ByVal e As NotifyCollectionChangedEventArgs)
		OnSelectionsChanged()
		Dim cancel As CancelCommand = Commands.Where(Function(cmd) TypeOf cmd Is CancelCommand).Select(Function(c) CType(c, CancelCommand)).FirstOrDefault
		If Not cancel Is Nothing AndAlso cancel.IsCanceling Then
			Return
		End If

		Try
			SetDefaultMenuFileNamesAndQueryParameterValues()

			If Me.ResourceContainer.Resources.Contains("ScriptHost") Then
				If Me.Selections.Count > 0 Then
					Dim host As ScriptHost = CType(Me.ResourceContainer.Resources("ScriptHost"), ScriptHost)
					If Not host.Implementation Is Nothing Then
						For Each scriptMethod As Method In host.Methods
							If scriptMethod.Name.Equals("Selections_Changed", StringComparison.CurrentCultureIgnoreCase) Then
								' The invocation result is not used.
								Dim result = host.Implementation.Invoke("Selections_Changed", Nothing)
								Exit For
							End If
						Next
					End If
				End If
			End If


		Catch ex As Exception
			Dim msg As String = "An exception occured when resetting default menu file names and query parameter values:" & vbCrLf & ex.Message
			MessageBox.Show(msg, "Error", MessageBoxButton.OK)
		End Try
	End Sub

#End Region


	''' <summary>
	''' Reselects the top-level document only while the provider is enabled, so active-document
	''' changes before Activate select nothing.
	''' </summary>
	Protected Overrides Sub OnActiveDocumentChanged()
		MyBase.OnActiveDocumentChanged()

		Dim provider As ISelectionProvider = TryCast(Me.ResourceContainer.Resources("SelectionProvider"), ISelectionProvider)
		If Not provider Is Nothing AndAlso provider.IsEnabled Then
			Trace.WriteLine("Selecting top level document.")
			provider.SelectTopLevelDocument()
		End If

	End Sub

End Class
