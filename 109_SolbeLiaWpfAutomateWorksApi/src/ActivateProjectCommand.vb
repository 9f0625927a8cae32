' Activates a named project on the nearest automate-mode presenter found above the target
' element's data context, and keeps the command's enabled state current. The enabled state is
' recomputed when the data context changes, when either helper reports a new value, and after each
' execution. With indirect set, the project name comes from a StringRange helper built from the
' given name instead of being used as written. A non-empty can-execute name adds a BooleanRange
' helper whose value decides the final case. Helpers are built only for an IWorkbookPresenter data
' context and are disposed when the data context changes.
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports SolbeLia.Interfaces.AutomateWorks
Imports System.ComponentModel

Public Class ActivateProjectCommand
	Inherits CommandBase

	''' <summary>
	''' When true, Connect builds a StringRange from the constructor's project name, and ProjectName
	''' returns that helper's value.
	''' </summary>
	Private _indirect As Boolean
	Friend Sub New(targetObject As FrameworkElement, projectName As String, canExecute As String, indirect As Boolean)

		_targetObject = targetObject
		_projectName = projectName
		_canExecuteRangeName = canExecute
		_indirect = indirect
		' Connect runs here because DataContextChanged does not fire for a data context that is
		' already set.
		Connect()
	End Sub
	Public ReadOnly Property Indirect As Boolean
		Get
			Return _indirect
		End Get
	End Property
	Private WithEvents _targetObject As FrameworkElement

	Public ReadOnly Property TargetObject As FrameworkElement
		Get
			Return _targetObject
		End Get
	End Property
	Private ReadOnly Property IsInDesignMode As Boolean
		Get
			' Off the dispatcher thread, the designer flag is read by marshalling the call through
			' Dispatcher.Invoke.
			If CheckAccess() Then
				Return DesignerProperties.GetIsInDesignMode(_targetObject)
			Else
				Return CBool(Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), TargetObject))
			End If
		End Get
	End Property
	Private _projectName As String
	Private WithEvents _projectNameHelper As StringRange
	Public ReadOnly Property ProjectName As String
		Get
			If _projectNameHelper Is Nothing Then
				Return _projectName
			Else
				Return _projectNameHelper.Value
			End If
		End Get
	End Property

	''' <summary>
	''' The constructor always overwrites this default; a null or empty value means no BooleanRange
	''' is created.
	''' </summary>
	Private _canExecuteRangeName As String = Boolean.TrueString
	Private WithEvents _canExecuteHelper As BooleanRange
	Private Sub _targetObject_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _targetObject.DataContextChanged

		' The old helpers are disposed before Connect replaces the fields, so no undisposed helper
		' is lost.
		If e.OldValue IsNot Nothing Then
			Disconnect()
		End If
		If e.NewValue IsNot Nothing Then
			Connect()
		End If
	End Sub
	Private Sub Disconnect()

		If _projectNameHelper IsNot Nothing Then
			_projectNameHelper.Dispose()
		End If
		_projectNameHelper = Nothing
		If _canExecuteHelper IsNot Nothing Then
			_canExecuteHelper.Dispose()
		End If
		_canExecuteHelper = Nothing
	End Sub
	Private Sub Connect()

		' For a data context that is not an IWorkbookPresenter, no helpers are built and
		' CanExecute keeps its previous value.
		If TargetObject IsNot Nothing AndAlso TargetObject.DataContext IsNot Nothing AndAlso GetType(IWorkbookPresenter).IsAssignableFrom(TargetObject.DataContext.GetType) Then
			If _indirect Then
				_projectNameHelper = New StringRange(TargetObject, _projectName, False)
			End If
			If Not String.IsNullOrEmpty(_canExecuteRangeName) Then
				_canExecuteHelper = New BooleanRange(TargetObject, _canExecuteRangeName, True, False, False)
			End If
			UpdateCanExecute()
		End If
	End Sub
	Private Sub UpdateCanExecute()
		If IsInDesignMode Then
			Return
		End If
		' Off-thread calls re-run synchronously on the dispatcher thread, so CanExecute is set
		' only there. Example: active project "A" and ProjectName "A" gives False; "A" and "B"
		' with no BooleanRange gives True.
		If CheckAccess() Then
			If AutomateModePresenter Is Nothing Then
				CanExecute = False
			ElseIf AutomateModePresenter.ActiveProject Is Nothing OrElse AutomateModePresenter.ActiveProject.Name = ProjectName Then
				CanExecute = False
			ElseIf _canExecuteHelper Is Nothing Then
				CanExecute = True
			Else
				CanExecute = _canExecuteHelper.Value
			End If
		Else
			Dispatcher.Invoke(AddressOf UpdateCanExecute)
		End If
	End Sub
	Private Sub _commandHelper_ValueChanged(sender As Object, e As EventArgs) Handles _projectNameHelper.ValueChanged
		UpdateCanExecute()
	End Sub
	Private Sub _canExecuteHelper_ValueChanged(sender As Object, e As EventArgs) Handles _canExecuteHelper.ValueChanged
		UpdateCanExecute()

	End Sub
	''' <summary>
	''' Follows ICompositePresenter.Parent links up from the data context and returns the first
	''' IAutomateModePresenter. The walk stops at a presenter that is not composite or has a null
	''' parent.
	''' </summary>
	Private ReadOnly Property AutomateModePresenter As IAutomateModePresenter
		Get
			If TargetObject Is Nothing Then
				Return Nothing
			End If
			Dim p = TryCast(TargetObject.DataContext, IPresenter)
			Do Until p Is Nothing
				Dim tp = TryCast(p, IAutomateModePresenter)
				If tp IsNot Nothing Then
					Return tp
				End If
				Dim cp = TryCast(p, ICompositePresenter)
				If cp IsNot Nothing Then
					p = cp.Parent
				Else
					p = Nothing
				End If
			Loop
			Return Nothing
		End Get
	End Property
	Protected Overrides Sub DoExecute(parameter As Object)
		MyBase.DoExecute(parameter)
		' A failed activation is reported through the presenter's IMessageService instead of being
		' rethrown.
		Try
			AutomateModePresenter.ActivateProject(ProjectName)
		Catch ex As Exception
			AutomateModePresenter.ServiceContainer.GetService(Of IMessageService)().ReportMessage(ex)
		End Try
		UpdateCanExecute()
	End Sub

End Class
