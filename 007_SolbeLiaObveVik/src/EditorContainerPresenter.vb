' Wraps a single editor presenter as its only child, when one is given, and exposes it to callers.
' Its own visibility is derived from its children each time visibility is updated.
Imports SolbeLia.ObveVik.Library
Imports System.Threading

Namespace SolbeLia.ObveVik

    Public Class EditorContainerPresenter
        Inherits UserInterFaceElementPresenter


        Private _editorPresenter As InputPresenterBase

        Friend Sub New(ByVal documentManagerModePresenter As DocumentManagerModePresenter, editorPresenter As InputPresenterBase)
            MyBase.New(documentManagerModePresenter)
            Me._editorPresenter = editorPresenter
            ' A Nothing editor is kept but not added, so the container then has no children and
            ' UpdateVisibility makes it invisible.
            If Me._editorPresenter IsNot Nothing Then Me.AddChild(Me._editorPresenter)
        End Sub

        Public ReadOnly Property EditorPresenter As InputPresenterBase

            Get
                Return Me._editorPresenter
            End Get

        End Property

        ''' <summary>
        ''' Visible when at least one child is visible after its own update. A cancelled token stops
        ''' the loop early, but IsVisible is still set from the children already seen; cancelling
        ''' before the first child leaves it False.
        ''' </summary>
        Public Overrides Sub UpdateVisibility(token As CancellationToken)

            Dim visible As Boolean = False

            For Each ip As UserInterFaceElementPresenter In Me.Children

                If token.IsCancellationRequested Then Exit For
                ip.UpdateVisibility(token)
                visible = visible Or ip.IsVisible

            Next
            Me.IsVisible = visible

        End Sub

    End Class

End Namespace
