Imports System.ComponentModel
Imports System.Windows.Forms
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports SolbeLia.Library.Application

''' <summary>
'''     Provides a command presenter for the run VBScript macro command.
''' </summary>
Public Class RunVbScriptCommandEditor
    Inherits TypedCommandEditorPresenter(Of RunVbScriptCommand)

    ''' <summary>
    '''     Creates a command presenter instance.
    ''' </summary>
    ''' <param name="commandPresenter">The owning command presenter.</param>
    Public Sub New(commandPresenter As CommandPresenter)
        ' Base construction runs first, so the dialog command below is created only after the
        ' base presenter is set up.
        MyBase.New(commandPresenter)
        ' The filter holds description|pattern pairs separated by bars. The second pair lets
        ' the user pick a file that is not a .vbs.
        Dim filter As String = "VBScript files (*.vbs)|*.vbs|All files(*.*)|*.*"
        _browseCommand = New BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, filter, True, False)
    End Sub


    Public ReadOnly Property BrowseCommand As FileDialogCommand
        Get
            Return _browseCommand
        End Get
    End Property

    ''' <summary>
    '''     Gets or sets the name of the script file to run.
    ''' </summary>
    ''' <value>The name of the script file.</value>
    Public Property FileName As String
        Get
            ' The getter returns the path as converted by the current link mode, while
            ' _fileName keeps the value exactly as it was set.
            Return CommandPresenter.LinkModePresenter.Mode.GetRelativePath(_fileName)
        End Get
        Set
            _fileName = Value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FileName)))
        End Set
    End Property

    Public Property Arguments As String
        Get
            Return _arguments
        End Get
        Set
            _arguments = Value
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Arguments)))
        End Set
    End Property

    ''' <summary>
    '''     Writes the control values into the current command instance.
    ''' </summary>
    Protected Overrides Sub UpdateCommand()
        MyBase.UpdateCommand()
        ' The stored value is written, not the converted FileName.
        Command.FileName = _fileName
        ' Arguments are written through RunExecutableCommand, which the command derives from.
        Command.Arguments = _arguments
    End Sub

    ''' <summary>
    '''     Reads the command part values into the control values.
    ''' </summary>
    ''' <param name="readDataFromModel">Indicates that the reader is asked to read data from the model.</param>
    Public Overrides Sub Activate(readDataFromModel As Boolean)
        ' The base activation runs first. The fields are set directly so each notification is
        ' raised once, after both values are loaded.
        MyBase.Activate(readDataFromModel)
        _arguments = Command.Arguments
        _fileName = Command.FileName
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Arguments)))
        OnPropertyChanged(New PropertyChangedEventArgs(NameOf(FileName)))
    End Sub

    ''' <summary>
    '''     Performs damage control of the macro edit data.
    ''' </summary>
    Protected Overrides Sub Validate()
        MyBase.Validate()
        ' Only a null or empty name is rejected. A name made only of spaces passes.
        If String.IsNullOrEmpty(_fileName) Then _
            Throw New ValidationException("Please enter executable name or path.")
    End Sub

    ''' <summary>
    '''     Holds the user entered script file name.
    ''' </summary>
    Private _fileName As String

    Private WithEvents _browseCommand As FileDialogCommand
    Private _arguments As String

    Private Sub _browseCommand_Executing(ByVal sender As Object, ByVal e As EventArgs) _
        Handles _browseCommand.Executing
        ' The dialog is seeded with the current name so that browsing starts from the file
        ' already chosen.
        _browseCommand.SelectedFileName = CommandPresenter.LinkModePresenter.Mode.GetRelativePath(FileName)
    End Sub

    Private Sub _browseCommand_Executed(ByVal sender As Object, ByVal e As EventArgs) Handles _browseCommand.Executed
        ' Cancelling leaves the name unchanged. An accepted file goes through the setter, so
        ' bindings are notified, and it is stored in relative form.
        If DirectCast(e, DialogResultEventArgs).Result = DialogResult.OK Then FileName = CommandPresenter.LinkModePresenter.Mode.GetRelativePath(_browseCommand.SelectedFileName)
    End Sub
End Class
