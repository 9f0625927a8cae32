' Represents one material database file in the editor's list, holding its file name, a display
' name and the custom property names collected from its materials. Its add command writes the file
' into the edited section as a database child plus one data column per custom property, skipping
' anything already present under a case-insensitive name match, and then queues a profile rebuild.
' Equality is by file name, ignoring case, which is how the editor avoids duplicate rows.
Imports SolbeLia.ObveVik
Imports System.IO
Imports SolbeLia.Library
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Application

Public Class SolidWorksMaterialDatabasePresenter
    Inherits PresenterBase
    Private _addToListCommand As Global.SolbeLia.Library.SimpleCommand
    ''' <summary>
    ''' Filled by the editor through the CustomPropertyNames getter after construction; the
    ''' reference itself never changes.
    ''' </summary>
    Private ReadOnly _customPropertyNames As New List(Of String)
    Public Sub New(editor As MaterialListEditorPresenter)
        MyBase.New(editor.ServiceContainer)
        Me._editor = editor
        _addToListCommand = New Global.SolbeLia.Library.SimpleCommand(ServiceContainer, AddressOf AddToList)
        ' Always enabled, so adding to the list can be repeated and relies on the existence checks
        ' to avoid duplicates.
        _addToListCommand.CanExecute = True
    End Sub

    Private Sub AddToList()
        Dim modePresenter As ProfileEditorModePresenter
        'Add a MaterialDatabaseSection.

        If _editor.SectionPresenter.Section.FindChildren(Of MaterialDatabaseSection)().Where(Function(item) item.Name.ToUpper().Equals(Path.GetFileNameWithoutExtension(Me.Name).ToUpper())).Select(Function(item) item).FirstOrDefault() Is Nothing Then
            ' A database section is added only when none with this name (without extension) exists, ignoring case.
            Dim newMD = _editor.SectionPresenter.Section.AddChild(Of MaterialDatabaseSection)()
            ' The section name drops the extension, e.g. "steel.sldmat" becomes "steel", while
            ' FileName keeps the full file name.
            newMD.Name = Path.GetFileNameWithoutExtension(Me.Name)
            newMD.FileName = Me.Name
        End If

        ' Now for every custom Property name we added...
        For Each CPName In CustomPropertyNames
            ' A column is added only when no existing data column has this name ignoring case,
            ' e.g. "Finish" is skipped if "FINISH" already exists.
            If _editor.SectionPresenter.Section.FindChildren(Of DataColumnSection)().Where(Function(item) item.Name.ToUpper().Equals(CPName.ToUpper())).Select(Function(item) item).FirstOrDefault() Is Nothing Then
                _editor.SectionPresenter.Section.AddChild(Of DataColumnSection)().Name = CPName
            End If
        Next
        ' Rebuild the profile... 
        modePresenter = Editor.ProfileEditorModePresenter
        ' The rebuild is queued on the application's task queue rather than run inline, and
        ' receives the queue's cancellation token.
        modePresenter.Mode.Application.EnqueueTask(Sub(token) modePresenter.Rebuild(token, True), "Rebuild", Nothing, Nothing, False, False)

    End Sub
    Public ReadOnly Property AddToListCommand As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _addToListCommand
        End Get
    End Property
    Public ReadOnly Property CustomPropertyNames As List(Of String)
        Get
            Return _customPropertyNames
        End Get
    End Property

    Public ReadOnly Property Editor As MaterialListEditorPresenter
        Get
            Return _editor
        End Get
    End Property

    Private _editor As MaterialListEditorPresenter

    Private _name As String = String.Empty
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            If _name <> value Then
                _name = value
                OnPropertyChanged(NameOf(Name))
            End If
        End Set
    End Property
    Private _displayName As String = String.Empty
    Public Property DisplayName As String
        Get
            Return _displayName
        End Get
        Set(value As String)
            If _displayName <> value Then
                _displayName = value
                OnPropertyChanged(NameOf(DisplayName))
            End If
        End Set
    End Property
    ''' <summary>
    ''' Defaults to expanded, although rows built by the editor's UpdateDatabases set it to False.
    ''' </summary>
    Private _isExpandedByDefault As Boolean = True
    Public Property IsExpandedByDefault As Boolean
        Get
            Return _isExpandedByDefault
        End Get
        Set(value As Boolean)
            If _isExpandedByDefault <> value Then
                _isExpandedByDefault = value
                OnPropertyChanged(NameOf(IsExpandedByDefault))
            End If
        End Set
    End Property
    Public Overrides Function Equals(obj As Object) As Boolean
        Dim other = TryCast(obj, SolidWorksMaterialDatabasePresenter)
        If other Is Nothing Then
            Return False
        Else
            ' Upper-casing both names makes "Steel.sldmat" and "STEEL.SLDMAT" equal.
            Return other.Name.ToUpper().Equals(Me.Name.ToUpper())
        End If
    End Function
End Class
