' Presents a date variable type section and its editor. The editor keeps a working copy of the
' format string: RevertChanges loads it from the section, and CommitChanges writes it back.
' Preview formats the current time with that copy, so the user sees the result while typing.
Imports System.ComponentModel
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Public Class DateVariableTypePresenter
    Inherits VariableTypePresenter(Of DateVariableTypeSection)

    Friend Sub New(s As VariableSectionPresenter)
        MyBase.New(s.ServiceContainer, New DateVariableTypeSection)
    End Sub
    Friend Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, type As DateVariableTypeSection)
        MyBase.New(serviceContainer, type)
    End Sub

    Friend Overrides Function CreatePresenter(parent As PresenterBase) As IPresenter
        Return New DateSelectorVariableTypeEditorPresenter(Me, DirectCast(parent, VariableEditorPresenter))
    End Function

End Class
Public Class DateSelectorVariableTypeEditorPresenter
    Inherits VariableTypeEditorPresenter(Of DateVariableTypeSection)

    Friend Sub New(variableType As DateVariableTypePresenter, parent As VariableEditorPresenter)
        MyBase.New(variableType, parent)
    End Sub

    Friend Overrides Sub CommitChanges()
        MyBase.CommitChanges()
        Me.VariableTypePresenter.VariableType.Format = Me._format
    End Sub
    Friend Overrides Sub RevertChanges()
        MyBase.RevertChanges()
        With Me.VariableTypePresenter.VariableType
            Me._format = .Format
        End With
    End Sub


    Private _format As String
    Public Property Format As String
        Get
            Return _format
        End Get
        Set(value As String)
            ' Assigning an equal value is a no-op, so no change flag or notification fires.
            If _format = value Then
                Return
            End If
            _format = value
            UserMadeChanges()
            OnPropertyChanged("Format")
            ' Preview is derived from the format, so it is announced as changed too.
            OnPropertyChanged(New PropertyChangedEventArgs("Preview"))
        End Set
    End Property

    Public ReadOnly Property Preview As String
        Get
            ' An invalid pattern, such as a lone "%", makes ToString throw FormatException, and
            ' the preview then shows an empty string. A Nothing or empty format falls back to the
            ' general pattern.
            Try
                Return DateTime.Now.ToString(_format)
            Catch ex As FormatException
                Return String.Empty
            End Try
        End Get
    End Property

End Class
