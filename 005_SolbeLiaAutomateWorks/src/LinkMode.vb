Imports System.ComponentModel
Imports System.IO
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

''' <summary>
''' Edits the steps of the configurator's command sheet: each row becomes a command presenter whose
''' editor changes the step, and saving writes the step back to its row. Paths are kept relative to
''' the configurator's folder.
''' </summary>
<Mode>
Public Class LinkMode
    Inherits Mode

    Private _source As ExcelCommandSource
    Private _workbook As IWorkbook

    Public Sub New(application As Application)
        MyBase.New(application)
        Presenter = New LinkModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

    Public ReadOnly Property Source As ExcelCommandSource
        Get
            Return _source
        End Get
    End Property

    ''' <summary>
    ''' The folder of the configurator workbook.
    ''' </summary>
    Public ReadOnly Property RootDirectoryName As String
        Get
            If _source Is Nothing Then Return String.Empty
            Return _source.RootDirectoryName
        End Get
    End Property

    ''' <summary>
    ''' A path below the configurator's folder made relative to it ("C:\cfg\parts\a.sldprt" with the
    ''' configurator in C:\cfg gives "parts\a.sldprt"); any other path is returned unchanged.
    ''' </summary>
    Public Function GetRelativePath(fileName As String) As String
        If String.IsNullOrEmpty(fileName) OrElse String.IsNullOrEmpty(RootDirectoryName) OrElse Not Path.IsPathRooted(fileName) Then Return fileName
        Dim root = RootDirectoryName.TrimEnd(Path.DirectorySeparatorChar) & Path.DirectorySeparatorChar
        If fileName.StartsWith(root, StringComparison.OrdinalIgnoreCase) Then Return fileName.Substring(root.Length)
        Return fileName
    End Function

    ''' <summary>
    ''' A relative path placed in the configurator's folder; a rooted path is returned unchanged.
    ''' </summary>
    Public Function GetAbsolutePath(fileName As String) As String
        If String.IsNullOrEmpty(fileName) OrElse Path.IsPathRooted(fileName) OrElse String.IsNullOrEmpty(RootDirectoryName) Then Return fileName
        Return Path.Combine(RootDirectoryName, fileName)
    End Function

    Public Overrides Sub Activate()
        MyBase.Activate()
        _workbook = DirectCast(Application, Application).GetConfiguratorWorkbook()
        If _workbook Is Nothing Then
            Throw New CommandSourceException("There is no configurator workbook to edit.")
        End If
        _source = New ExcelCommandSource(_workbook, ExcelCommandSource.CommandSheetName, Nothing, False)
        _source.Open()
        _source.Validate()
        DirectCast(Presenter, LinkModePresenter).Load()
    End Sub

End Class

''' <summary>
''' Presenter of the link mode: the steps of the command sheet and the one being edited.
''' </summary>
Public Class LinkModePresenter
    Inherits TypedModePresenter(Of LinkMode)

    Private ReadOnly _commands As New ObjectModel.ObservableCollection(Of CommandPresenter)
    Private _selectedCommand As CommandPresenter

    Friend Sub New(mode As LinkMode)
        MyBase.New(mode)
    End Sub

    Public ReadOnly Property Commands As ObjectModel.ObservableCollection(Of CommandPresenter)
        Get
            Return _commands
        End Get
    End Property

    ''' <summary>
    ''' The step being edited; its editor reads the step when it is selected.
    ''' </summary>
    Public Property SelectedCommand As CommandPresenter
        Get
            Return _selectedCommand
        End Get
        Set(value As CommandPresenter)
            _selectedCommand = value
            If _selectedCommand IsNot Nothing AndAlso _selectedCommand.Editor IsNot Nothing Then _selectedCommand.Editor.Activate(True)
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(SelectedCommand)))
        End Set
    End Property

    Friend Sub Load()
        _commands.Clear()
        Using enumerator = Mode.Source.CreateEnumerator(Threading.CancellationToken.None)
            While enumerator.MoveNext()
                _commands.Add(New CommandPresenter(Me, enumerator.Current))
            End While
        End Using
    End Sub

End Class
