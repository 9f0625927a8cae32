' Holds one titled group of preview elements for a PreviewPage and shares the page's service
' container through PresenterBase. Fill turns each selected custom property into a
' UiElementPresenter. Properties exposes those elements as a collection whose reference never
' changes.
Imports System.Collections.ObjectModel

Namespace SolbeLia.ObveVik
Public Class UiGroupPresenter
    Inherits SolbeLia.Library.PresenterBase

    Private _parent As PreviewPage
    Private _header As String

    Private ReadOnly _properties As New ObservableCollection(Of UiElementPresenter)


    Friend Sub New(parent As PreviewPage)
        MyBase.New(parent.ServiceContainer)

        Me._parent = parent
    End Sub

    Public ReadOnly Property Parent As PreviewPage
        Get
            Return Me._parent
        End Get
    End Property

    Public Property Header As String
        Get
            Return Me._header
        End Get

        Set(ByVal value As String)
            Me._header = value
        End Set
    End Property

    Public ReadOnly Property Properties As ObservableCollection(Of UiElementPresenter)
        Get
            Return Me._properties
        End Get
    End Property

    ''' <summary>
    ''' Elements are appended and never cleared, so calling Fill twice on one group duplicates its
    ''' entries. Unselected properties are skipped and the input order is kept. For example, [A
    ''' selected, B not, C selected] gives elements A then C.
    ''' </summary>
    Public Sub Fill(properties As List(Of CustomPropertyPresenter))

        For Each p As CustomPropertyPresenter In properties

            If p.IsSelected Then
                Dim element As New UiElementPresenter(Me, p)
                Me._properties.Add(element)
            End If
        Next
    End Sub
End Class
End Namespace
