Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Controls
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik


    ''' <summary>
    ''' Root element of all of our user-defined user interface elements.
    ''' </summary>
    Public Class ProfileUserInterfacePresenter
        Inherits UserInterfaceElementPresenter

        Public Sub New(documentManagerPresenter As DocumentManagerModePresenter)
            MyBase.New(documentManagerPresenter)
        End Sub

        ''' <summary>
        ''' Gets an enumerable set of all elements in this element's entire hierarcy.
        ''' </summary>
        Public Iterator Function Descendents() As IEnumerable(Of UserInterfaceElementPresenter)
            ' The element itself is never yielded, only its children and their subtrees.
            Dim itemsToTraverse = New Stack(Of UserInterfaceElementPresenter)(Children)

            While itemsToTraverse.Count > 0
                ' Children are pushed in order, so the last sibling is popped first and listed
                ' with its whole subtree before earlier siblings.
                Dim thisElement = itemsToTraverse.Pop()

                For Each child In thisElement.Children
                    itemsToTraverse.Push(child)
                Next

                Yield thisElement
            End While
        End Function
    End Class

End Namespace
