''' <summary>
''' Edits the profile's root section: comments, description and legacy script are held in local
''' fields, and the editor also offers two help commands and a count of all profile elements.
''' Comment and description edits are wrapped in undo units registered with the UndoManager. The
''' field change, the property notification and UserMadeChanges all happen inside each unit's do and
''' undo callbacks. LegacyScript is assigned directly, with no undo unit. CommitChanges writes the
''' three fields into the root section before the base commit. RevertChanges reloads them from the
''' section after the base revert and raises a notification for each one.
''' </summary>
Public Class RootEditorPresenter
    Inherits GenericEditorPresenter(Of RootSectionPresenter)

    Private _showHelpCommand As ShowHelpTopicCommand
    Private _showLegacyScriptHelpCommand As ShowHelpTopicCommand
    Private _comment As String
    Private _description As String
    Private _legacyScript As String
    Private _hasLegacyScript As Boolean

    Friend Sub New(section As RootSectionPresenter)
        MyBase.New(section, Nothing)

        ' Each help command gets a function that looks up its topic on the section, rather than a
        ' topic already looked up.
        _showHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("ProfileSettings"))
        _showLegacyScriptHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("LegacyScript"))
    End Sub

    Public ReadOnly Property ShowHelpCommand() As ShowHelpTopicCommand
        Get
            Return _showHelpCommand
        End Get
    End Property

    Public ReadOnly Property ShowLegacyScriptHelpCommand() As ShowHelpTopicCommand
        Get
            Return _showLegacyScriptHelpCommand
        End Get
    End Property

    ''' <summary>
    ''' When the root node is selected, gives an indication of how many elements the entire profile has.
    ''' </summary>
    Public ReadOnly Property Message() As String
        Get
            Dim total = 0

            ' The variable is declared before the lambda is assigned so the lambda can call itself
            ' recursively through it.
            Dim counterFunc As Action(Of IEnumerable(Of ProfileSectionPresenter))
            counterFunc = Sub(sections As IEnumerable(Of ProfileSectionPresenter))
                              For Each section In sections
                                  counterFunc.Invoke(section.Children)
                              Next

                              ' Each level adds its own size after all of its descendants are
                              ' counted. For example, two top-level sections, one of which holds
                              ' three childless sections, count 0 for each empty Children, 3 for
                              ' the children, then 2, for a total of 5.
                              total += sections.Count
                          End Sub

            counterFunc.Invoke(Me.ProfileEditorModePresenter.ProfileSections)

            Return $"You have total {total} elements in your profile"
        End Get
    End Property

    Public Property ProfileComments() As String
        Get
            Return _comment
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and an empty string as equal, so setting "" over a
            ' Nothing comment does nothing and creates no undo unit.
            If _comment = value Then Return
            ' Once the editor is disposed, edits are dropped so that no undo unit refers to it.
            If IsDisposed Then Return

            ' The old value is captured here so the undo callback can restore it.
            Dim oldValue = _comment

            ' The field is not assigned outside this unit. The new value takes effect only when
            ' the undo manager runs the first callback, and the second callback puts back oldValue
            ' with the same notification and change mark.
            Dim undoRedoUnit = New Library.Application.CallbackUndoUnit(Me, "Change Comments in Root",
                Sub()
                    _comment = value
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileComments"))
                    UserMadeChanges()
                End Sub,
                Sub()
                    _comment = oldValue
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileComments"))
                    UserMadeChanges()
                End Sub)
            ServiceContainer.GetService(Of Library.Application.UndoManager).Add(undoRedoUnit)
        End Set
    End Property

    Public Property ProfileDescription() As String
        Get
            Return _description
        End Get
        Set(value As String)
            ' This uses the same undo-unit pattern as ProfileComments, including the rule that
            ' Nothing and "" count as equal.
            If _description = value Then Return
            If IsDisposed Then Return

            Dim oldValue = _description
            Dim undoRedoUnit = New Library.Application.CallbackUndoUnit(Me, "Change Description in Root",
                Sub()
                    _description = value
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileDescription"))
                    UserMadeChanges()
                End Sub,
                Sub()
                    _description = oldValue
                    OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileDescription"))
                    UserMadeChanges()
                End Sub)
            ServiceContainer.GetService(Of Library.Application.UndoManager).Add(undoRedoUnit)
        End Set
    End Property

    Public Property LegacyScript() As String
        Get
            Return _legacyScript
        End Get
        Set(value As String)
            ' There is no equality check and no undo unit, so every assignment marks the editor
            ' changed, even one with the same value. HasLegacyScript is not recomputed here.
            _legacyScript = value
            UserMadeChanges()
            Me.OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("LegacyScript"))
        End Set
    End Property

    Public ReadOnly Property HasLegacyScript() As Boolean
        Get
            Return _hasLegacyScript
        End Get
    End Property

    Protected Overrides Sub CommitChanges()
        ' The local fields are written into the section before the base commit runs.
        Dim rootSection = SectionPresenter.Section
        rootSection.ProfileComments = _comment
        rootSection.ProfileDescription = _description
        rootSection.LegacyScript = _legacyScript

        MyBase.CommitChanges()
    End Sub

    Protected Overrides Sub RevertChanges()
        ' The base revert runs first, and then the local fields are reloaded from the section.
        MyBase.RevertChanges()
        Dim rootSection = SectionPresenter.Section

        _comment = rootSection.ProfileComments
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileComments"))
        _description = rootSection.ProfileDescription
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("ProfileDescription"))

        _legacyScript = rootSection.LegacyScript
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("LegacyScript"))
        ' Any non-Nothing script, even an empty one, counts as present. This flag is only
        ' recomputed on revert, so editing LegacyScript does not change it until the next revert.
        _hasLegacyScript = _legacyScript IsNot Nothing
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs("HasLegacyScript"))
    End Sub

End Class
