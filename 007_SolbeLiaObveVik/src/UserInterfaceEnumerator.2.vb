Imports System.Activities
Imports SolbeLia.ObveVik.Profile
Imports SolbeLia.ObveVik.Profile.UserInterface
Imports SolbeLia.ObveVik.Profile.UserInterface.Elements

Namespace SolbeLia.ObveVik
Partial Public Class UserInterfaceEnumerator

    ''' <summary> Enumerates all the items in the Profiles user interface elements.</summary>
    ''' <remarks> This is a recursive iterator.</remarks>
    Private Iterator Function EnumerateUserInterface(element As IProfilElementUi) As IEnumerable(Of UserInterfaceEnumeratorResult)

        ' Every call yields StartParent first and EndParent last, even with no children, so
        ' consumers can always pair them.
        Dim results As List(Of UserInterfaceEnumeratorResult) = New List(Of UserInterfaceEnumeratorResult)

        ' Start Parent
        Yield New UserInterfaceEnumeratorResult With {.Parent = Element, .Type = UserInterfaceEnumeratorResultType.StartParent}

        ' Members
        For Each child In element.Children

            ' Sub Objects
            For Each subChild In GetChildren(child)

                Yield subChild

            Next

            ' Each child's own entry comes after everything GetChildren yields for it.
            Yield New UserInterfaceEnumeratorResult With {.Parent = Element, .Child = child, .Type = UserInterfaceEnumeratorResultType.Child}

        Next

        ' End Parent
        Yield New UserInterfaceEnumeratorResult With {.Parent = Element, .Type = UserInterfaceEnumeratorResultType.EndParent}

    End Function

    ''' <summary> Enumerates all the items below the root user interface element.</summary>
    Public Iterator Function Enumerate() As IEnumerable(Of UserInterfaceEnumeratorResult)

        ' Nothing is walked until the result is enumerated, and each new enumeration walks the
        ' tree again.
        For Each result In GetChildren(_ui)

            Yield result

        Next

    End Function


End Class
End Namespace
