' Lets the user edit the name and description of a user variable group section. Edits are held in
' fields until the editor commits or reverts. The property setters mark the editor as changed and
' notify bindings. CommitChanges writes the held values to the section and to the presenter's
' header, and RevertChanges reloads them from the section, including the read-only Id.
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Public Class VariableGroupEditorPresenter
    Inherits EditorPresenter(Of UserVariableGroupSectionPresenter)

    Friend Sub New(ByVal section As UserVariableGroupSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    ''' <summary>
    ''' Set only from the section in RevertChanges, so it stays Nothing until a revert has run.
    ''' </summary>
    Private _id As String
    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Private _name As String
    ''' <summary>
    ''' Name of the Section that can be modified by the User.
    ''' </summary>
    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' Assigning the same value returns early, so no change is flagged and no notification
            ' is raised.
            If _name = value Then Return

            _name = value
            UserMadeChanges()
            OnPropertyChanged(New Global.System.ComponentModel.PropertyChangedEventArgs("Name"))
        End Set
    End Property

    Private _description As String
    ''' <summary>
    ''' Description of the Section that can be modified by the User.
    ''' </summary>
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            If _description = value Then Return

            _description = value
            UserMadeChanges()
            OnPropertyChanged(New Global.System.ComponentModel.PropertyChangedEventArgs("Description"))
        End Set
    End Property

    ''' <summary>
    ''' Transfers changes to the underlying XmlSectionPresenter.
    ''' </summary>
    Protected Overrides Sub CommitChanges()
        With (SectionPresenter.Section)
            .Name = Name
            .Description = Description
        End With
        ' Keeps the header shown for the presenter in step with the committed name.
        SectionPresenter.Header = Name

        MyBase.CommitChanges()
    End Sub

    ''' <summary>
    ''' Reverts changes to the underlying XmlSectionPresenter.
    ''' </summary>
    Protected Overrides Sub RevertChanges()
        With (SectionPresenter.Section)
            ' The backing fields are set directly, bypassing the setters, so reloading does not
            ' count as a user change.
            _name = .Name
            OnPropertyChanged(New Global.System.ComponentModel.PropertyChangedEventArgs("Name"))
            _description = .Description
            OnPropertyChanged(New Global.System.ComponentModel.PropertyChangedEventArgs("Description"))
            _id = .Id
        End With

        MyBase.RevertChanges()
    End Sub
End Class
