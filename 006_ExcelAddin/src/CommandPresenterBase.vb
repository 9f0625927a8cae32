Imports System.Windows.Input

''' <summary>
''' Provides base functionality for command presenters in MVP paradigm.
''' </summary>
Public Class CommandPresenterBase
	Inherits PresenterBase
	Implements ICommand

	Event CanExecuteChanged(ByVal sender As Object, ByVal e As EventArgs) _
		Implements ICommand.CanExecuteChanged


	Private _helpTopic As String
	Private _parent As CommandPresenterBase
	Private _localizationPath As String
	Private _canExecute As Boolean
	Private _headerCandidate As String
	Private _header As String
	Private _toolTipCandidate As String
	Private _toolTip As String
	Private _parameter As Object

	''' <summary>
	''' Initializes a new instance of the <see cref="CommandPresenterBase"/> class.
	''' </summary>
	Protected Sub New()
		' Without a parent, the path and the help topic default to the runtime type name, for
		' example "OkCommand" for that subclass.
		Me._localizationPath = Me.GetType.Name
		Me._helpTopic = Me.GetType.Name
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="CommandPresenterBase"/> class.
	''' </summary>
	''' <param name="parent">The parent presenter.</param>
	Protected Sub New(parent As CommandPresenterBase)
		' Leaves _localizationPath unset so that LocalizationPath builds it from the parent on
		' first read.
		Me._parent = parent
		Me._helpTopic = Me.GetType.Name
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="CommandPresenterBase"/> class.
	''' </summary>
	''' <param name="localizationPath">The string resource path.</param>
	Protected Sub New(localizationPath As String)
		Me._localizationPath = localizationPath
		Me._helpTopic = Me.GetType.Name
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="CommandPresenterBase"/> class.
	''' </summary>
	''' <param name="parent">The parent presenter.</param>
	''' <param name="localizationPath">The string resource path.</param>
	Protected Sub New(parent As CommandPresenterBase, localizationPath As String)
		Me._parent = parent
		Me._localizationPath = localizationPath
		Me._helpTopic = Me.GetType.Name
	End Sub

	''' <summary>
	''' Initializes a new instance of the <see cref="CommandPresenterBase"/> class.
	''' </summary>
	''' <param name="parent">The parent presenter.</param>
	''' <param name="localizationPath">The string resource path.</param>
	''' <param name="helpTopic">The help topic.</param>
	Protected Sub New(parent As CommandPresenterBase, localizationPath As String, helpTopic As String)
		Me._parent = parent
		Me._localizationPath = localizationPath
		Me._helpTopic = helpTopic
	End Sub

	Private Function CanExecuteImpl(parameter As Object) As Boolean _
		Implements ICommand.CanExecute
		Return Me.VerifyCanExecute(parameter)
	End Function

	Private Sub ExecuteImpl(parameter As Object) _
		Implements ICommand.Execute
		Me.DoExecute(parameter)
	End Sub

	''' <summary>
	''' Gets the help topic.
	''' </summary>
	Public ReadOnly Property HelpTopic() As String
		Get
			Return Me._helpTopic
		End Get
	End Property

	''' <summary>
	''' Gets the parent presenter.
	''' </summary>
	Public ReadOnly Property Parent() As CommandPresenterBase
		Get
			Return Me._parent
		End Get
	End Property

	''' <summary>
	''' Gets the localization path.
	''' </summary>
	Public Overridable ReadOnly Property LocalizationPath() As String
		Get
			' Built once and then cached. With a parent whose path is "Main", an OkCommand
			' gets "Main.OkCommand" (ChrW(46) is the dot). An empty parent path yields the
			' bare type name.
			If Me._localizationPath Is Nothing Then
				If Me._parent Is Nothing Then
					Me._localizationPath = Me.GetType.Name
				Else
					Dim builder As New System.Text.StringBuilder
					Dim parentLocalizationPath As String
					builder.Append(Me.GetType.Name)
					parentLocalizationPath = Me._parent.LocalizationPath
					If (Not String.IsNullOrEmpty(parentLocalizationPath)) Then
						builder.Insert(0, ChrW(46))
						builder.Insert(0, parentLocalizationPath)
					End If
					Me._localizationPath = builder.ToString
				End If
			End If
			Return Me._localizationPath
		End Get
	End Property

	Public Overridable ReadOnly Property Key() As String
		Get
			Dim name As String = Me.GetType.Name
			Dim actual As String
			' Drops the last seven characters when "Command" appears after the first position,
			' so "OkCommand" gives "Ok". A name beginning with "Command" is returned whole,
			' because IndexOf then returns 0.
			If (name.IndexOf("Command") > 0) Then
				actual = name.Substring(0, (name.Length - "Command".Length))
			Else
				actual = name
			End If
			Return actual
		End Get
	End Property


	''' <summary>
	''' Gets or sets a value indicating
	''' whether this instance can execute.
	''' </summary>
	Public Property CanExecute() As Boolean
		Get
			Return Me._canExecute
		End Get
		Set(value As Boolean)
			' CanExecuteChanged is raised only when the value actually changes. Assigning the
			' same value raises nothing.
			Dim changed As Boolean = False
			If (Me._canExecute <> value) Then
				changed = True
			End If
			Me._canExecute = value
			If changed Then
				Me.OnCanExecuteChanged(EventArgs.Empty)
			End If
		End Set
	End Property

	Private ReadOnly Property ICommandPresenter_Header() As String
		Get
			' Translated on first read and then cached. Assigning Nothing through Header makes
			' the next read translate again.
			If Me._header Is Nothing Then
				Me._header = Me.Translate("Header", Me._headerCandidate)
			End If
			Return Me._header
		End Get
	End Property

	Public Property Header() As String
		Get
			Return Me.ICommandPresenter_Header
		End Get
		Set(value As String)
			' Both names are raised so that bindings to either property refresh.
			If (Not String.Equals(Me._header, value)) Then
				Me._header = value
				Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Header"))
				Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ICommandPresenter_Header"))
			End If
		End Set
	End Property

	Private ReadOnly Property ICommandPresenter_ToolTip() As String
		Get
			If Me._toolTip Is Nothing Then
				Me._toolTip = Me.Translate("ToolTip", Me._toolTipCandidate)
			End If
			Return Me._toolTip
		End Get
	End Property

	''' <summary>
	''' Builds the key from defaultValue, or from LocalizationPath when that is empty, and
	''' appends "." plus the property name unless the key already contains it. For example, the
	''' path "AddNewListDialogPresenter.OkCommand" with "Header" gives
	''' "AddNewListDialogPresenter.OkCommand.Header".
	''' </summary>
	Private Function Translate(propertyName As String, defaultValue As String) As String
		Dim stringResource As StringResource = Globals.ThisAddIn.StringResource

		' Without a loaded resource the default is returned unchanged, and it may be Nothing.
		If stringResource Is Nothing Then
			Return defaultValue
		End If


		Try
			Dim key As String = defaultValue

			If (String.IsNullOrEmpty(key)) Then
				key = Me.LocalizationPath
			End If

			If (Not key.Contains(propertyName)) Then
				key = key & "." & propertyName
			End If

			Dim translation As String = stringResource.Translate(key)

			' An empty translation falls back to defaultValue. When no default was given it
			' falls back to the localization path, which the LocalizationPath read above has
			' already filled.
			If (String.IsNullOrEmpty(translation)) Then
				If (defaultValue Is Nothing) Then
					Return Me._localizationPath
				Else
					Return defaultValue
				End If
			Else
				Return translation
			End If
		Catch ex As System.InvalidOperationException
			Return ex.Message
		End Try
	End Function

	''' <summary>
	''' Gets or sets the tool tip.
	''' </summary>
	Public Property ToolTip() As String
		Get
			Return Me.ICommandPresenter_ToolTip
		End Get
		Set(value As String)
			If (Not String.Equals(Me._toolTip, value)) Then
				Me._toolTip = value
				Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ToolTip"))
				Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ICommandPresenter_ToolTip"))
			End If
		End Set
	End Property

	''' <summary>
	''' Gets the parameter.
	''' </summary>
	Public ReadOnly Property Parameter() As Object
		Get
			Return Me._parameter
		End Get
	End Property

	''' <summary>
	''' Gets the icon resource key.
	''' </summary>
	Public Overridable ReadOnly Property IconResourceKey() As Type
		Get
			Return Me.GetType
		End Get
	End Property

	Private ReadOnly Property ICommandPresenter_IconResourceKey() As String
		Get
			Return Me.IconResourceKey.Name
		End Get
	End Property

	Public Sub ShowHelp()
		If String.IsNullOrEmpty(Me._helpTopic) Then
		End If
	End Sub

	Protected Overridable Sub AddHandlers()
	End Sub

	Protected Overridable Sub RemoveHandlers()
	End Sub

	Protected Overridable Sub OnCanExecuteChanged(e As EventArgs)
		' Off the owning thread, the raise is queued on Dispatcher and re-enters this method
		' there, so handlers always run where CheckAccess is true. The queued call returns
		' before they run.
		If CheckAccess() Then
			RaiseEvent CanExecuteChanged(Me, e)
		Else
			Dispatcher.BeginInvoke(New Action(Of EventArgs)(AddressOf Me.OnCanExecuteChanged), New Object(0) {e})
		End If
	End Sub

	''' <summary>
	''' Does the execution logic.
	''' </summary>
	''' <param name="parameter">The paramemter required to execute this command.</param>
	Protected Overridable Sub DoExecute(parameter As Object)
		' Executing and Executed fire back to back here. Overrides that call the base first do
		' their own work after both events.
		Me.OnExecuting(EventArgs.Empty)
		Me.OnExecuted(EventArgs.Empty)
	End Sub

	''' <summary>
	''' Verify the can execute status of the command.
	''' </summary>
	''' <param name="parameter">The required parameter.</param>
	''' <returns>True if the command can execute otherwise false.</returns>
	''' <remarks>The default implementation returns the value set in <see cref="CanExecute" />
	'''  property.</remarks>
	Protected Overridable Function VerifyCanExecute(parameter As Object) As Boolean
		Return Me._canExecute
	End Function

	''' <summary>
	''' Occurs when the command is being executed.
	''' </summary>
	Public Event Executing As EventHandler
	Protected Overridable Sub OnExecuting(e As EventArgs)
		RaiseEvent Executing(Me, e)
	End Sub

	''' <summary>
	''' Occurs when the command has been executed.
	''' </summary>
	Public Event Executed As EventHandler
	Protected Overridable Sub OnExecuted(e As EventArgs)
		RaiseEvent Executed(Me, e)
	End Sub

	Protected Overrides Sub Dispose(disposing As Boolean)
		MyBase.Dispose(disposing)
		Me.RemoveHandlers()
	End Sub

End Class
