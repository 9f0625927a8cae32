Imports System.ComponentModel
Imports System.Windows.Input

''' <summary>
''' Provides base functionality for command presenters in MVP paradigm.
''' </summary>
Public Class CommandPresenterBase
    Inherits PresenterBase
    Implements Interfaces.Application.ICommandPresenter

    Public Event CanExecuteChanged(ByVal sender As Object, ByVal e As EventArgs) Implements System.Windows.Input.ICommand.CanExecuteChanged

    Private ReadOnly _helpTopic As String
    Private ReadOnly _parent As Interfaces.Application.ICommandPresenter
    Private _localizationPath As String
    Private _canExecute As Boolean
    Private _header As String
    Private _toolTip As String
    Private _parameter As Object

    Protected Sub New()
        Me.New(CType(Nothing, Interfaces.Application.IServiceContainer), Nothing, Nothing)
    End Sub

    Protected Sub New(localizationPath As String)
        Me.New(CType(Nothing, Interfaces.Application.IServiceContainer), localizationPath, Nothing)
    End Sub

    Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
        Me.New(serviceContainer, Nothing, Nothing)
    End Sub

    Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String)
        Me.New(serviceContainer, localizationPath, Nothing)
    End Sub

    ''' <summary>
    ''' Without a localization path or help topic both default to the runtime type name.
    ''' </summary>
    Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer, localizationPath As String, helpTopic As String)
        MyBase.New(serviceContainer)
        _localizationPath = If(String.IsNullOrEmpty(localizationPath), Me.GetType.Name, localizationPath)
        _helpTopic = If(String.IsNullOrEmpty(helpTopic), Me.GetType.Name, helpTopic)
    End Sub

    Protected Sub New(parent As Interfaces.Application.ICommandPresenter)
        Me.New(parent, Nothing, Nothing)
    End Sub

    Protected Sub New(parent As Interfaces.Application.ICommandPresenter, localizationPath As String)
        Me.New(parent, localizationPath, Nothing)
    End Sub

    ''' <summary>
    ''' A child shares its parent's service container. Without a localization path it is built from
    ''' the parent's path on first read.
    ''' </summary>
    Protected Sub New(parent As Interfaces.Application.ICommandPresenter, localizationPath As String, helpTopic As String)
        MyBase.New(If(parent Is Nothing, Nothing, parent.ServiceContainer))
        _parent = parent
        If Not String.IsNullOrEmpty(localizationPath) Then _localizationPath = localizationPath
        _helpTopic = If(String.IsNullOrEmpty(helpTopic), Me.GetType.Name, helpTopic)
    End Sub

    Private Function CanExecuteImpl(parameter As Object) As Boolean Implements System.Windows.Input.ICommand.CanExecute
        Return Me.VerifyCanExecute(parameter)
    End Function

    Private Sub ExecuteImpl(parameter As Object) Implements System.Windows.Input.ICommand.Execute
        _parameter = parameter
        Me.DoExecute(parameter)
    End Sub

    ''' <summary>
    ''' Runs the command, as a click on it does.
    ''' </summary>
    Public Sub Execute(parameter As Object)
        ExecuteImpl(parameter)
    End Sub

    Public ReadOnly Property HelpTopic() As String
        Get
            Return GetHelpTopic()
        End Get
    End Property

    Protected Overridable Function GetHelpTopic() As String
        Return _helpTopic
    End Function

    Public ReadOnly Property Parent() As Interfaces.Application.ICommandPresenter
        Get
            Return _parent
        End Get
    End Property

    ''' <summary>
    ''' With a parent whose path is "Main", an OkCommand gets "Main.OkCommand".
    ''' </summary>
    Public Overridable ReadOnly Property LocalizationPath() As String Implements Interfaces.Application.ICommandPresenter.LocalizationPath
        Get
            If _localizationPath Is Nothing Then
                Dim parentLocalizationPath As String = Nothing
                If _parent IsNot Nothing Then parentLocalizationPath = _parent.LocalizationPath
                If String.IsNullOrEmpty(parentLocalizationPath) Then
                    _localizationPath = Me.GetType.Name
                Else
                    _localizationPath = parentLocalizationPath & "." & Me.GetType.Name
                End If
            End If
            Return _localizationPath
        End Get
    End Property

    ''' <summary>
    ''' The type name without a trailing "Command", so "OkCommand" gives "Ok".
    ''' </summary>
    Public Overridable ReadOnly Property Key() As String
        Get
            Dim name As String = Me.GetType.Name
            If name.IndexOf("Command") > 0 Then
                Return name.Substring(0, name.Length - "Command".Length)
            End If
            Return name
        End Get
    End Property

    Public Property CanExecute() As Boolean
        Get
            Return _canExecute
        End Get
        Set(value As Boolean)
            If _canExecute <> value Then
                _canExecute = value
                Me.OnCanExecuteChanged(EventArgs.Empty)
            End If
        End Set
    End Property

    Private ReadOnly Property ICommandPresenter_Header() As String Implements Interfaces.Application.ICommandPresenter.Header
        Get
            If _header Is Nothing Then
                _header = Me.Translate("Header")
            End If
            Return _header
        End Get
    End Property

    Public Property Header() As String
        Get
            Return Me.ICommandPresenter_Header
        End Get
        Set(value As String)
            If Not String.Equals(_header, value) Then
                _header = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Header"))
            End If
        End Set
    End Property

    Private ReadOnly Property ICommandPresenter_ToolTip() As String Implements Interfaces.Application.ICommandPresenter.ToolTip
        Get
            If _toolTip Is Nothing Then
                _toolTip = Me.Translate("ToolTip")
            End If
            Return _toolTip
        End Get
    End Property

    Public Property ToolTip() As String
        Get
            Return Me.ICommandPresenter_ToolTip
        End Get
        Set(value As String)
            If Not String.Equals(_toolTip, value) Then
                _toolTip = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("ToolTip"))
            End If
        End Set
    End Property

    ''' <summary>
    ''' Looks up LocalizationPath & "." & propertyName with the ITranslationProvider of the service
    ''' container; without a provider, or without a translation, the localization path is returned.
    ''' </summary>
    Private Function Translate(propertyName As String) As String
        Dim key As String = Me.LocalizationPath & "." & propertyName
        Dim provider As Interfaces.Application.ITranslationProvider = Nothing
        If Me.ServiceContainer IsNot Nothing Then
            provider = Me.ServiceContainer.GetService(Of Interfaces.Application.ITranslationProvider)()
        End If
        If provider Is Nothing Then Return Me.LocalizationPath
        Dim translation As String = provider.Translate(key)
        If String.IsNullOrEmpty(translation) Then Return Me.LocalizationPath
        Return translation
    End Function

    Public ReadOnly Property Parameter() As Object
        Get
            Return _parameter
        End Get
    End Property

    Public Overridable ReadOnly Property IconResourceKey() As Type
        Get
            Return Me.GetType
        End Get
    End Property

    Private ReadOnly Property ICommandPresenter_IconResourceKey() As String Implements Interfaces.Application.ICommandPresenter.IconResourceKey
        Get
            Return Me.IconResourceKey.Name
        End Get
    End Property

    Public Sub ShowHelp()
        If Me.ServiceContainer Is Nothing Then Return
        Dim helpService = Me.ServiceContainer.GetService(Of Interfaces.Application.IHelpService)()
        If helpService IsNot Nothing Then helpService.ShowHelp(Me.HelpTopic)
    End Sub

    Protected Overridable Sub AddHandlers()
    End Sub

    Protected Overridable Sub RemoveHandlers()
    End Sub

    Protected Overridable Sub OnCanExecuteChanged(e As EventArgs)
        If CheckAccess() Then
            RaiseEvent CanExecuteChanged(Me, e)
        Else
            Dispatcher.BeginInvoke(Windows.Threading.DispatcherPriority.Normal, New Action(Of EventArgs)(AddressOf Me.OnCanExecuteChanged), e)
        End If
    End Sub

    ''' <summary>
    ''' Does the execution logic.
    ''' </summary>
    Protected Overridable Sub DoExecute(parameter As Object)
        Me.OnExecuting(EventArgs.Empty)
        Me.OnExecuted(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' The default returns the value set in CanExecute.
    ''' </summary>
    Protected Overridable Function VerifyCanExecute(parameter As Object) As Boolean
        Return _canExecute
    End Function

    Public Event Executing As EventHandler
    Protected Overridable Sub OnExecuting(e As EventArgs)
        RaiseEvent Executing(Me, e)
    End Sub

    Public Event Executed As EventHandler
    Protected Overridable Sub OnExecuted(e As EventArgs)
        RaiseEvent Executed(Me, e)
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        Me.RemoveHandlers()
    End Sub

End Class
