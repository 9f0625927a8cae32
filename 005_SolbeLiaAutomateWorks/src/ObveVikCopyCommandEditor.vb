Imports SolbeLia.Interfaces
Imports System.ComponentModel
Imports SolbeLia.Library.Application


''' <summary>
''' Editor model for the ObveVik copy command. It holds the profile file path, mode name and
''' copy profile name, and offers a browse command for picking the profile file.
''' </summary>
Public Class ObveVikCopyCommandEditor
    Inherits TypedCommandEditorPresenter(Of SolbeLia.Interfaces.Cad.ObveVikCopyCommand)

    Private _profilePath As String

    Public Property ProfilePath() As String
        Get
            Return _profilePath
        End Get
        Set(ByVal value As String)
            _profilePath = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("ProfilePath"))
        End Set
    End Property

#Region " Browse Command method "

    ''' <summary>
    ''' WithEvents attaches the Executing and Executed handlers below to whatever instance is
    ''' assigned to this field.
    ''' </summary>
    Private WithEvents _browseCommand As SolbeLia.Library.Application.FileDialogCommand

    Private Sub _browseCommand_Executed(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _browseCommand.Executed
        ' Only an OK result changes the path, so cancelling the dialog keeps the current profile.
        If DirectCast(e, SolbeLia.Library.Application.DialogResultEventArgs).Result = System.Windows.Forms.DialogResult.OK Then
            ProfilePath = _browseCommand.SelectedFileName
        End If
    End Sub

    Private Sub _browseCommand_Executing(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles _browseCommand.Executing
        ' Seeds the dialog with the current path before it opens.
        _browseCommand.SelectedFileName = _profilePath
    End Sub

    ''' <summary>
    ''' Gets the browse command for the profile file.
    ''' </summary>
    Public ReadOnly Property BrowseCommand() As SolbeLia.Library.Application.FileDialogCommand
        Get
            Return _browseCommand
        End Get
    End Property

#End Region

    Private _modeName As String

    Public Property ModeName() As String
        Get
            Return _modeName
        End Get
        Set(ByVal value As String)
            _modeName = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("ModeName"))
        End Set
    End Property

    Private _copyProfileName As String

    Public Property CopyProfileName() As String
        Get
            Return _copyProfileName
        End Get
        Set(ByVal value As String)
            _copyProfileName = value
            Me.OnPropertyChanged(New PropertyChangedEventArgs("CopyProfileName"))
        End Set
    End Property


#Region "Constructor"
    ''' <summary>
    ''' Initializes a new instance of the ObveVikCopyCommandEditor class.
    ''' </summary>
    ''' <param name="commandPresenter">Owner presenter</param>
    Public Sub New(ByVal commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

        ' Dialog filter made of display text and pattern pairs separated by "|": profile files
        ' first, then all files.
        Dim fileDialogMask As String = "ObveVik profiles (*.cwpx)|*.cwpx|All files(*.*)|*.*"

        _browseCommand = New SolbeLia.Library.Application.BrowseForFileCommand(commandPresenter.ServiceContainer, String.Empty, fileDialogMask, True, False)

    End Sub

#End Region

#Region " Command overrides "
    ''' <summary>
    ''' Updates the command with the values currently set in the editor.
    ''' </summary>
    Protected Overrides Sub UpdateCommand()
        MyBase.UpdateCommand()
        ' ProfilePath is set through ObveVikCommand, which the command derives from.
        Command.ProfilePath = _profilePath
        Command.ModeName = _modeName
        Command.CopyProfileName = _copyProfileName

    End Sub

    ''' <summary>
    ''' Activates the command editor model, reading or writing its data as requested.
    ''' </summary>
    ''' <param name="readDataFromModel">Specifies whether or not visible data should be
    '''             read from the underlying model.</param>
    Public Overrides Sub Activate(ByVal readDataFromModel As Boolean)
        MyBase.Activate(readDataFromModel)
        ' The fields are reloaded whatever readDataFromModel says.
        _profilePath = Command.ProfilePath
        _modeName = Command.ModeName
        _copyProfileName = Command.CopyProfileName

        ' The fields were set directly, bypassing the setters, so each binding is notified here.
        OnPropertyChanged(New PropertyChangedEventArgs("ProfilePath"))
        OnPropertyChanged(New PropertyChangedEventArgs("ModeName"))
        OnPropertyChanged(New PropertyChangedEventArgs("CopyProfileName"))
    End Sub
#End Region

End Class
