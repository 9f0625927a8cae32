' Exposes a command that launches an external program, with the program path, its arguments and an
' enable flag optionally taken from worksheet cells. When the target's data context is a workbook
' presenter, Connect creates StringRange helpers for command and arguments in indirect mode and a
' BooleanRange for the enable condition. A data-context change disposes these helpers and rebuilds
' them. UpdateCanExecute, always applied on the dispatcher thread, enables the command only while
' no launched process is running, the enable cell is True and the resolved file exists. DoExecute
' starts the process and the Exited handler clears it; each then re-evaluates CanExecute.
Imports System.ComponentModel
Imports System.IO
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Markup
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Application

Public Class ExecuteCommand
  Inherits CommandBase

  Private ReadOnly _indirect As Boolean

  Public ReadOnly Property Indirect As Boolean
    Get
      Return _indirect
    End Get
  End Property


  ''' <summary>
  ''' Marshals the designer check to the dispatcher when called from another thread, such as the
  ''' process Exited callback.
  ''' </summary>
  Protected ReadOnly Property IsInDesignMode As Boolean
    Get
      If CheckAccess() Then
        Return DesignerProperties.GetIsInDesignMode(_targetObject)
      Else
        Return Dispatcher.Invoke(New Func(Of DependencyObject, Boolean)(AddressOf DesignerProperties.GetIsInDesignMode), TargetObject)
      End If
    End Get
  End Property

  Private WithEvents _targetObject As FrameworkElement

  Public ReadOnly Property TargetObject As FrameworkElement
    Get
      Return _targetObject
    End Get
  End Property

  Private ReadOnly _commandRangeName As String
  Private WithEvents _commandHelper As StringRange

  Public ReadOnly Property Command As String
    Get
      ' In indirect mode the constructor argument is a cell name and the value comes from that
      ' cell. Otherwise the argument is the literal command.
      If _commandHelper Is Nothing Then
        Return _commandRangeName
      Else
        Return _commandHelper.Value
      End If
    End Get
  End Property

  Private ReadOnly _argumentsRangeName As String
  Private _argumentHelper As StringRange

  Public ReadOnly Property Arguments As String
    Get
      If _argumentHelper Is Nothing Then
        Return _argumentsRangeName
      Else
        Return _argumentHelper.Value
      End If
    End Get
  End Property

  Private ReadOnly _canExecuteRangeName As String = [Boolean].TrueString
  Private WithEvents _canExecuteHelper As BooleanRange

  Private _fullPath As String


  Friend Sub New(targetObject As FrameworkElement, ByVal command As String, ByVal arguments As String, ByVal canExecute As String, ByVal indirect As Boolean)
    _targetObject = targetObject
    _commandRangeName = command
    _argumentsRangeName = arguments
    _canExecuteRangeName = canExecute
    _indirect = indirect
    Connect()
  End Sub

  Private Sub _targetObject_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles _targetObject.DataContextChanged
    ' Helpers bound to the old context are disposed before new ones are built for the new context.
    ' A cleared context leaves no helpers.
    If e.OldValue IsNot Nothing Then
      Disconnect()
    End If
    If e.NewValue IsNot Nothing Then
      Connect()
    End If
  End Sub

  Private Sub Disconnect()
    If _commandHelper IsNot Nothing Then
      _commandHelper.Dispose()
    End If
    _commandHelper = Nothing
    If _argumentHelper IsNot Nothing Then
      _argumentHelper.Dispose()
    End If
    _argumentHelper = Nothing

    If _canExecuteHelper IsNot Nothing Then
      _canExecuteHelper.Dispose()
    End If
    _canExecuteHelper = Nothing
  End Sub

  Private Sub Connect()
    If TargetObject IsNot Nothing Then
      If TargetObject.DataContext IsNot Nothing Then
        If GetType(IWorkbookPresenter).IsAssignableFrom(TargetObject.DataContext.GetType()) Then
          If _indirect Then
            ' These two helpers exist only in indirect mode, so outside it FullPath and DoExecute
            ' use the literal strings.
            _commandHelper = New StringRange(TargetObject, _commandRangeName, False)
            _argumentHelper = New StringRange(TargetObject, _argumentsRangeName, False)
          End If
          If Not String.IsNullOrEmpty(_canExecuteRangeName) Then
            ' The enable cell is matched against the Boolean markers True and False. An empty name
            ' creates no helper, so only file existence and the running process decide.
            _canExecuteHelper = New BooleanRange(TargetObject, _canExecuteRangeName, True, False, False)
          End If
          UpdateCanExecute()
        End If
      End If
    End If
  End Sub

  Protected Overridable Sub UpdateCanExecute()
    If IsInDesignMode = True Then
    Else
      If CheckAccess() = True Then
        ' UI thread
        If _process Is Nothing Then
          If _canExecuteHelper Is Nothing Then
            CanExecute = File.Exists(FullPath)
          Else
            If _canExecuteHelper.Value = True Then
              CanExecute = File.Exists(FullPath)
            Else
              CanExecute = False
            End If
          End If
        Else
          CanExecute = False
        End If
      Else
        ' Off the UI thread, the method re-runs itself synchronously through the dispatcher, so
        ' CanExecute is set only there.
        Dispatcher.Invoke(New Action(AddressOf UpdateCanExecute))
      End If
    End If
  End Sub

  Private ReadOnly Property FullPath As String
    Get
      Dim result As String
      Dim filePath As String = _commandRangeName
      If Not _commandHelper Is Nothing Then
        filePath = _commandHelper.Value
      End If
      ' Only relative paths are searched; a rooted path goes straight to GetFullPath.
      If Not Path.IsPathRooted(filePath) Then
        If filePath.StartsWith(Path.DirectorySeparatorChar.ToString) Then
          filePath = filePath.Substring(1)
        End If
        ' PATH folders are tried in order and the first existing match wins: "tool.exe" with PATH
        ' "C:\A;C:\B" checks C:\A\tool.exe, then C:\B\tool.exe.
        Dim folders() As String = Environment.GetEnvironmentVariable("PATH").Split(New Char() {";"c})
        ' Try to find the file in each folder in the PATH environment variable
        For Each folder In folders
          folder = folder.Trim()
          If Not folder.EndsWith(Path.DirectorySeparatorChar.ToString) Then
            folder += Path.DirectorySeparatorChar.ToString
          End If
          Dim potentialPath As String = folder + filePath
          If File.Exists(potentialPath) Then
            Return potentialPath
          End If
        Next
      End If
      ' With no match, the relative path resolves against the current directory, and File.Exists
      ' in UpdateCanExecute then decides.
      result = filePath
      Return Path.GetFullPath(result)
    End Get
  End Property

  Private Sub _commandHelper_ValueChanged(sender As Object, e As EventArgs) Handles _commandHelper.ValueChanged
    UpdateCanExecute()
  End Sub

  Private Sub _canExecuteHelper_ValueChanged(sender As Object, e As EventArgs) Handles _canExecuteHelper.ValueChanged
    UpdateCanExecute()
  End Sub

  Protected ReadOnly Property ProjectPresenter As IProjectPresenter
    Get
      If TargetObject Is Nothing Then
        Return Nothing
      End If
      ' Follows composite presenters' Parent links until a project presenter is found. A presenter
      ' that is neither kind ends the search with Nothing.
      Dim presenter As IPresenter = TryCast(TargetObject.DataContext, IPresenter)
      While presenter IsNot Nothing
        Dim foundPresenter As IProjectPresenter = TryCast(presenter, IProjectPresenter)
        If foundPresenter IsNot Nothing Then
          Return foundPresenter
        End If
        Dim compositePresenter As ICompositePresenter = TryCast(presenter, ICompositePresenter)
        If compositePresenter IsNot Nothing Then
          presenter = compositePresenter.Parent
        Else
          presenter = Nothing
        End If
      End While
      Return Nothing
    End Get
  End Property

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    Dim fileName As String = FullPath
    Dim arguments As String
    If _argumentHelper Is Nothing Then
      arguments = _argumentsRangeName
    Else
      arguments = _argumentHelper.Value
    End If

    Try
      Dim processStartInfo As New ProcessStartInfo(fileName, arguments)
      _process = New Process()
      _process.StartInfo = processStartInfo
      ' Needed for the Exited event to fire, which is what re-enables the command.
      _process.EnableRaisingEvents = True
      _process.Start()
    Catch ex As Exception
      ' A failed start drops the process so the command is not left disabled.
      If _process IsNot Nothing Then
        _process.Dispose()
        _process = Nothing
      End If
      Dim projectPresenterFound As IProjectPresenter = ProjectPresenter
      If projectPresenterFound IsNot Nothing Then
        projectPresenterFound.ServiceContainer.GetService(Of IMessageService).ReportMessage(ex)
      Else
        ' Without a project presenter, the error is shown in a plain message box.
        MessageBox.Show(ex.Message)
      End If
    End Try
    UpdateCanExecute()
  End Sub

  Private WithEvents _process As Process

  Private Sub _process_Exited(sender As Object, e As EventArgs) Handles _process.Exited
    ' Exited is raised on a worker thread, so UpdateCanExecute marshals back to the dispatcher.
    _process.Dispose()
    _process = Nothing
    UpdateCanExecute()
  End Sub

  Protected Overrides Sub Dispose(disposing As Boolean)
    MyBase.Dispose(disposing)
    ' Releases the three cell helpers after the base cleanup.
    Disconnect()

  End Sub

End Class
