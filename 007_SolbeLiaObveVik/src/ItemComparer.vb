' Orders grid rows that wrap items of a tree, so that each ancestor comes before its descendants,
' whole branches stay together, and siblings sort by one variable's value. Compare picks which
' pair of items to rank from how the two items are related in the tree. InternalCompare then reads
' the variable through GetValue and compares the values as numbers when both parse, otherwise as
' strings. Ties fall back to the rows' positions in the parent presenter's Items. The non-generic
' IComparer entry point casts both arguments and delegates to Compare.
Imports SolbeLia.ObveVik
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
Public Class ItemComparer
    Implements IComparer

    Public Sub New(parent As TableViewGridPresenter, sortVariableRef As String, sortDirection As ListSortDirection)
        _sortVariableRef = sortVariableRef
        _sortDirection = sortDirection
        _parent = parent
    End Sub

    Public Function Compare(x As ItemItemPresenter, y As ItemItemPresenter) As Integer
        Dim level As Integer
        ' Ancestry wins regardless of sort direction: a descendant always ranks after its
        ' ancestor.
        If x.Item.IsDescendantOf(y.Item) Then
            level = 1
        ElseIf y.Item.IsDescendantOf(x.Item) Then
            level = -1
        ElseIf x.Item.Parent Is y.Item.Parent Then
            level = InternalCompare(x.Item, y.Item)
        ElseIf x.Item.Root Is y.Item.Root Then
            ' Items in different branches of one root compare by their ancestors directly below
            ' their nearest common ancestor, so whole branches move together.
            Dim xParent = x.Item
            ' Climbs from x until the parent of xParent is an ancestor of y. For x=A/B/C and
            ' y=A/D/E, this stops at B, whose parent A contains E.
            Do While Not y.Item.IsDescendantOf(xParent.Parent)
                xParent = xParent.Parent
            Loop
            Dim yParent = y.Item
            ' Then climbs from y to the sibling of xParent under that same parent (D here), so B
            ' and D are compared.
            Do While yParent.Parent IsNot xParent.Parent
                yParent = yParent.Parent
            Loop
            level = InternalCompare(xParent, yParent)
        Else
            level = InternalCompare(x.Item.Root, y.Item.Root)
        End If
        Dim c As Integer
        If level = 0 Then
            ' Equal keys keep the order the rows already have in Items, which gives a stable sort.
            c = _parent.Items.IndexOf(x) - _parent.Items.IndexOf(y)
        Else
            c = level
        End If
        Return c
    End Function

    Private Function InternalCompare(x As Item, y As Item) As Integer
        Dim xValue As String
        Dim yValue As String

        ' Descending order swaps the operands instead of negating the result.
        If _sortDirection = ListSortDirection.Ascending Then
            xValue = GetValue(x)
            yValue = GetValue(y)
        Else
            yValue = GetValue(x)
            xValue = GetValue(y)
        End If

        Dim c As Integer
        ' Both values must pass IsNumeric and Double.TryParse to compare numerically. For example,
        ' "10" and "9" give 1 as numbers, but a negative result as strings.
        If IsNumeric(xValue) And IsNumeric(yValue) Then
            Dim xNumeric As Double
            Dim yNumeric As Double
            If Double.TryParse(xValue, xNumeric) And Double.TryParse(yValue, yNumeric) Then
                c = xNumeric.CompareTo(yNumeric)
            Else
                c = String.Compare(xValue, yValue)
            End If
        Else
            c = String.Compare(xValue, yValue)
        End If

        Return c
    End Function

    Private Function GetValue(i As Item) As String
        ' A missing item or variable yields an empty string, which sorts before any non-empty
        ' value.
        If i Is Nothing Then Return String.Empty
        Dim v = i(_sortVariableRef)
        If v Is Nothing Then Return String.Empty
        Return v.Value
    End Function

    Private Function IComparer_Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Return Compare(CType(x, ItemItemPresenter), CType(y, ItemItemPresenter))
    End Function

    Private _sortVariableRef As String
    Private _sortDirection As ListSortDirection
    Private _parent As TableViewGridPresenter
End Class
End Namespace
