' Extension that yields an item and every descendant depth-first, using an explicit stack rather
' than recursion.
Imports System.Runtime.CompilerServices
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik
Public Module Expressions

    <Extension>
    Iterator Function GetChildItems(item As SolbeLia.ObveVik.Activities.Api.IItem) As IEnumerable(Of SolbeLia.ObveVik.Activities.Api.IItem)
        Dim s As Stack(Of SolbeLia.ObveVik.Activities.Api.IItem)
        Dim ci As SolbeLia.ObveVik.Activities.Api.IItem
        Dim i As SolbeLia.ObveVik.Activities.Api.IItem

        s = New Stack(Of SolbeLia.ObveVik.Activities.Api.IItem)
        s.Push(item)
        While s.Count
            ci = s.Pop()
            Yield ci
            ' Children are pushed in listed order, so the last child is popped and visited first,
            ' and siblings come out reversed.
            For Each i In ci.ChildItems
                s.Push(i)
            Next
        End While

    End Function
End Module
End Namespace
