' Flattens the profile user-interface element tree into a lazy depth-first sequence of steps. For
' each element it yields StartParent, then every step of its descendants, then Child, then
' EndParent, so an element's Child step comes after all of its descendants. For A containing B the
' order is StartParent(A), StartParent(B), Child(B), EndParent(B), Child(A), EndParent(A).
' UiElements covers the top level and GetChildren recurses one level per call.
Imports System.Collections
Imports System.Runtime.CompilerServices

Namespace SolbeLia.ObveVik
    Public Class UserInterfaceEnumerator


        Private _topLevelOnly As Boolean
        Private _ui As ProfileUserInterfacePresenter
        Private _enumerator As IEnumerator(Of UserInterfaceEnumeratorResult)

        Sub New(ui As ProfileUserInterfacePresenter)
            _ui = ui
            _enumerator = UiElements()
        End Sub

        Public ReadOnly Property UserInterface As ProfileUserInterfacePresenter
            Get
                Return _ui
            End Get
        End Property
        ''' <summary>
        ''' Recursive and lazy: nested iterators are created only as the consumer advances, one per
        ''' depth level.
        ''' </summary>
        Private Iterator Function GetChildren(parent As UserInterfaceElementPresenter) As IEnumerable(Of UserInterfaceEnumeratorResult)
            For Each child In parent.UserInterfaceElements
                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.StartParent,
                    .Parent = child
                }
                For Each grandchild In GetChildren(child)
                    Yield grandchild
                Next
                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.Child,
                    .Child = child
                }

                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.EndParent,
                    .Parent = child
                }

            Next
        End Function
        ''' <summary>
        ''' Same pattern as GetChildren, rooted at the interface's top-level elements; each call
        ''' starts a new pass.
        ''' </summary>
        Friend Iterator Function UiElements() As IEnumerable(Of UserInterfaceEnumeratorResult)
            For Each child In _ui.UserInterfaceElements
                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.StartParent,
                    .Parent = child
                }
                For Each grandchild In GetChildren(child)
                    Yield grandchild
                Next

                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.Child,
                    .Child = child
                }
                Yield New UserInterfaceEnumeratorResult With {
                    .Type = UserInterfaceEnumeratorResultType.EndParent,
                    .Parent = child
                }
            Next
        End Function
        ''' <summary>
        ''' Start and end steps fill Parent and the Child step fills Child; the other property stays
        ''' Nothing.
        ''' </summary>
        Public Class UserInterfaceEnumeratorResult
            Property Type As UserInterfaceEnumeratorResultType
            Property Parent As UserInterfaceElementPresenter
            Property Child As UserInterfaceElementPresenter
        End Class
        Public Enum UserInterfaceEnumeratorResultType
            StartParent
            Child
            EndParent
        End Enum

    End Class
End Namespace
