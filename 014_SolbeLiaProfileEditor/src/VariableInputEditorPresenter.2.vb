' Presenters for the command rows of a table editor and of a variable input editor. Each row wraps
' a command section and lets the user choose the activity it runs; table rows can also be deleted
' and moved up or down. The activity choices come from the OnCommand activity type of the mode
' section that encloses the editor's section. TableCommandPresenter writes its activity reference
' to the section as soon as it changes, while VariableInputCommandPresenter holds its header and
' activity until CommitChanges. The add and delete command presenters change the model's section
' tree and the editor's Commands collection together, then flag the editor as changed.
Imports System.Collections.ObjectModel
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Activities

Public Class TableCommandPresenter
    Inherits PresenterBase

    ' Editable properties
    Private WithEvents _commands As ObservableCollection(Of TableCommandPresenter)
    Private _parent As EditorPresenter
    Private WithEvents _deleteCommand As Global.SolbeLia.Library.SimpleCommand
    Private _commandSection As CommandSection

    ''' <summary>
    ''' _parent and _commandSection must be assigned before CreateActivityProperty runs, because it
    ''' reads the parent's section to find the mode, and its commits write into _commandSection.
    ''' </summary>
    Public Sub New(ByVal parent As EditorPresenter, ByVal commands As ObservableCollection(Of TableCommandPresenter), ByVal commandSection As CommandSection)
        _parent = parent
        _commandSection = commandSection
        _commands = commands

        CreateActivityProperty(commandSection.ActivityRef)

        _deleteCommand = New Global.SolbeLia.Library.SimpleCommand

        _deleteCommand.CanExecute = True
    End Sub

    Public ReadOnly Property DeleteCommand As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _deleteCommand
        End Get
    End Property

    Public ReadOnly Property CommandSection As CommandSection
        Get
            Return _commandSection
        End Get
    End Property

    Private WithEvents _moveUp As New Global.SolbeLia.Library.SimpleCommand


    Public ReadOnly Property MoveUp As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _moveUp
        End Get
    End Property

    Private WithEvents _moveDown As New Global.SolbeLia.Library.SimpleCommand

    Public ReadOnly Property MoveDown As Global.SolbeLia.Library.SimpleCommand
        Get
            Return _moveDown
        End Get
    End Property

    Private Sub _parent_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) _
                                           Handles _commands.CollectionChanged
        ' The first row cannot move up and the last cannot move down, so the commands are disabled
        ' wherever Move would go out of range; for example, in a three-row list the row at index 0
        ' gets MoveUp disabled. The values are recomputed on every change to the shared
        ' collection.
        _moveUp.CanExecute = (Not Me Is _commands.First)
        _moveDown.CanExecute = (Not Me Is _commands.Last)
    End Sub

    Private Sub _moveDown_Executed(sender As Object, e As EventArgs) Handles _moveDown.Executed
        Dim index As Integer = _commands.IndexOf(Me)

        ' Moves this row one place later in the shared collection, which raises CollectionChanged
        ' so each row still subscribed to the collection refreshes its move commands.
        _commands.Move(index, index + 1)
        _parent.UserMadeChanges()
    End Sub

    Private Sub _moveUp_Executed(sender As Object, e As EventArgs) Handles _moveUp.Executed
        Dim index As Integer = _commands.IndexOf(Me)

        _commands.Move(index, index - 1)
        _parent.UserMadeChanges()
    End Sub

    ''' <summary>
    ''' Reads and writes the command section directly, without flagging a change.
    ''' </summary>
    Public Property Header As String
        Get
            Return CommandSection.Header
        End Get
        Set(value As String)
            CommandSection.Header = value
        End Set
    End Property

    Private _activity As SelectedSectionProperty(Of ActivitySection)
    ''' <summary>
    ''' Exposes a customizable property to the XAML.
    ''' </summary>
    Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
        Get
            Return _activity
        End Get
    End Property

    Private Sub CreateActivityProperty(activityRef As String)
        Dim _modeSection As ModeSection = _parent.SectionPresenter.Section.FindParent(Of ModeSection)
        Dim _profileSections As ActivityTypeSection = _modeSection.Activities.OnCommand

        ' The change callback is this class's own UserMadeChanges, so a new activity selection is
        ' committed to the section at once.
        _activity = New SelectedSectionProperty(Of ActivitySection)(AddressOf UserMadeChanges,
                                                                    AddressOf _parent.ProfileEditorModePresenter.RequestEditorForNewSection,
                                                                    _profileSections, Function(section) DirectCast(section, ActivitySection).Name,
                                                                    Nothing, Nothing)

        ' Call this to create the children of this property.
        _activity.CreateSections(activityRef)
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Activity"))
    End Sub

    Private Sub UserMadeChanges()
        ' Immediately copy changes onto the ObveVik objects since the escape to cancel capability has been lost.
        CommitChanges()
        _parent.UserMadeChanges()
    End Sub

    Friend Sub CommitChanges()
        ' Stores the reference of the currently selected activity section on the command section.
        _commandSection.ActivityRef = _activity.SelectedSectionRef
    End Sub

    Private Sub _commands_CollectionChanged(sender As Object, e As System.Collections.Specialized.NotifyCollectionChangedEventArgs) Handles _commands.CollectionChanged
        _moveUp.CanExecute = (Not Me Is _commands.First)
        _moveDown.CanExecute = (Not Me Is _commands.Last)
    End Sub

    Private Sub _deleteCommand_Executed(sender As Object, e As EventArgs) Handles _deleteCommand.Executed
        ' Clearing the WithEvents field before Remove detaches this row's CollectionChanged
        ' handlers, so they do not run for a row that is no longer in the list.
        Dim commands As ObservableCollection(Of TableCommandPresenter) = _commands
        _commands = Nothing
        commands.Remove(Me)
        _parent.UserMadeChanges()
    End Sub
End Class

''' <summary>
''' Represents a CanExecute command in a VariableInputEditorPresenter.
''' </summary>
Public Class AddCommandCommandPresenter
    Inherits CommandPresenterBase
    Private _editor As VariableInputEditorPresenter

    Friend Sub New(ByVal editor As VariableInputEditorPresenter)
        _editor = editor
        CanExecute = True
    End Sub

    ''' <summary>
    ''' Creates the command section under the editor's section, then wraps it in a section presenter
    ''' from the factory and in an editor row. The model tree, the presenter tree and the editor's
    ''' Commands list each gain one entry.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        Dim newSection As New CommandSection(_editor.SectionPresenter.Section)
        Dim sectionPresenter As CommandSectionPresenter
        Dim commandPresenter As VariableInputCommandPresenter

        ' The model child is added before the presenter is created; the editor's section must be
        ' an XmlElementSection or the cast throws.
        DirectCast(_editor.SectionPresenter.Section, XmlElementSection).AddChild(newSection, -1)
        sectionPresenter = DirectCast(SectionPresenterFactory.Instance.Create(_editor.SectionPresenter, newSection),
                                       CommandSectionPresenter)
        _editor.SectionPresenter.Children.Add(sectionPresenter)
        commandPresenter = New VariableInputCommandPresenter(_editor, sectionPresenter)
        _editor.Commands.Add(commandPresenter)
        _editor.UserMadeChanges()
    End Sub

End Class

''' <summary>
''' Represents a CanExecute command in a VariableInputCommandPresenter.
''' </summary>
Public Class DeleteCommandCommandPresenter
    Inherits CommandPresenterBase
    Private _editor As VariableInputEditorPresenter
    Private _commandPresenter As VariableInputCommandPresenter

    Friend Sub New(ByVal editor As VariableInputEditorPresenter, ByVal commandPresenter As VariableInputCommandPresenter)
        _editor = editor
        _commandPresenter = commandPresenter
        CanExecute = True
    End Sub

    ''' <summary>
    ''' The command section is removed from the model at once rather than held until commit, and
    ''' only then is its row removed from the editor's list.
    ''' </summary>
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)

        _commandPresenter.CommandSection.Remove()
        _editor.Commands.Remove(_commandPresenter)
        _editor.UserMadeChanges()
    End Sub
End Class

''' <summary>
''' Represents a command in a VariableInputEditorPresenter.
''' </summary>
Public Class VariableInputCommandPresenter
    Inherits EditorDetailsPresenter(Of VariableInputEditorPresenter)

    Private _deleteCommand As DeleteCommandCommandPresenter
    Private _commandSection As CommandSectionPresenter
    Private _header As String

    ''' <summary>
    ''' Creates a new VariableInputCommandPresenter that uses a ModeActivityType.
    ''' </summary>
    Public Sub New(ByVal parent As VariableInputEditorPresenter, ByVal command As CommandSectionPresenter)
        MyBase.New(parent)
        _commandSection = command
        ' The header is held here and written back to the section presenter and the section only
        ' in CommitChanges.
        _header = command.Header
        CreateActivityProperty(command.Section.ActivityRef)

        _deleteCommand = New DeleteCommandCommandPresenter(parent, Me)
    End Sub

    Public ReadOnly Property DeleteCommand As DeleteCommandCommandPresenter
        Get
            Return _deleteCommand
        End Get
    End Property

    Public ReadOnly Property CommandSection As CommandSectionPresenter
        Get
            Return _commandSection
        End Get
    End Property

    Public Property Header As String
        Get
            Return _header
        End Get
        Set(value As String)
            ' Only a real change raises the notification and flags the editor as changed.
            If _header <> value Then
                _header = value
                OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Header"))
                UserMadeChanges()
            End If
        End Set
    End Property


    Private _activity As SelectedSectionProperty(Of ActivitySection)
    ''' <summary>
    ''' Exposes a customizable property to the XAML.
    ''' </summary>
    Public ReadOnly Property Activity As SelectedSectionProperty(Of ActivitySection)
        Get
            Return _activity
        End Get
    End Property

    Private Sub CreateActivityProperty(activityRef As String)
        Dim _modeSection As ModeSection = Parent.SectionPresenter.Section.FindParent(Of ModeSection)
        Dim _profileSections As ActivityTypeSection = _modeSection.Activities.OnCommand

        ' Selections go through ActivitySelected, which may rename the header before flagging the
        ' change.
        _activity = New SelectedSectionProperty(Of ActivitySection)(AddressOf ActivitySelected,
                                                                    AddressOf Parent.ProfileEditorModePresenter.RequestEditorForNewSection,
                                                                    _profileSections, Function(section) DirectCast(section, ActivitySection).Name,
                                                                    Nothing, Nothing)

        ' Call this to create the children of this property.
        _activity.CreateSections(activityRef)
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("Activity"))
    End Sub

    Private Sub ActivitySelected()
        ' A header still equal to the section Id counts as unnamed and takes the selected
        ' activity's name. For example, with Id and header both "Cmd1", choosing activity "Print"
        ' sets the header to "Print", but a header already renamed to "Go" is kept. Choosing None
        ' leaves the header unchanged.
        If Header = CommandSection.Section.Id AndAlso _activity.SelectedSection IsNot SelectedSectionItem.None Then Header = _activity.SelectedSection.Name

        UserMadeChanges()
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        ' The header goes to both the section presenter and the section, so the header shown and
        ' the header stored agree.
        _commandSection.Header = _header
        _commandSection.Section.Header = _header
        _commandSection.Section.ActivityRef = _activity.SelectedSectionRef
    End Sub

End Class
