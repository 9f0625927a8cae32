' Edits a selector text section through buffered copies of its name, description and value.
' RevertChanges loads the buffers from the section and CommitChanges writes them back before
' refreshing the header. Each setter ignores an unchanged value and otherwise reports the edit
' through UserMadeChanges.
Imports SolbeLia.ObveVik

Public Class SelectorTextEditorPresenter : Inherits EditorPresenter(Of SelectorTextSectionPresenter)
    Private _name As String
    Private _value As String
    Private _description As String

    Friend Sub New(ByVal section As SelectorTextSectionPresenter, ByVal editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    Public Sub DataEdited()
        UserMadeChanges()
    End Sub
    Protected Overrides Sub CommitChanges()
        MyBase.CommitChanges()

        ' Buffered values reach the section only here, so edits stay pending until the editor
        ' commits.
        With Me.SectionPresenter.Section
            .Name = _name
            .Description = _description
            .Value = _value
        End With

        ' The header is updated after the fields are written so it shows the new values.
        Me.SectionPresenter.UpdateHeader()
    End Sub

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        ' Reverting overwrites all three buffers with the section's stored values, dropping
        ' uncommitted edits.
        With Me.SectionPresenter.Section
            _name = .Name
            _description = .Description
            _value = .Value
        End With
    End Sub

    Public Property Name As String
        Get
            Return _name
        End Get
        Set(value As String)
            ' Assigning the same text does not mark the editor dirty.
            If _name = value Then
                Return
            End If

            _name = value
            UserMadeChanges()
        End Set
    End Property

    Public Property Value As String
        Get
            Return _value
        End Get
        Set(value As String)
            If _value = value Then
                Return
            End If

            _value = value
            UserMadeChanges()
        End Set
    End Property
    Public Property Description As String
        Get
            Return _description
        End Get
        Set(value As String)
            If _description = value Then Return

            _description = value
            UserMadeChanges()
        End Set
    End Property
End Class
