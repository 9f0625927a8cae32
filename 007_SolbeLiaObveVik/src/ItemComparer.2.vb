' Orders the ItemItemPresenter rows of a TableViewGridPresenter by one item variable while keeping
' item trees grouped. An item sorts after its own ancestors, siblings compare by value, and other
' items compare through their top-level ancestors or roots; ties fall back to grid position.
Namespace SolbeLia.ObveVik
Public Class ItemComparer
    Implements IComparer

    Public Sub New(parent As TableViewGridPresenter, sortVariableRef As String, sortDirection As System.ComponentModel.ListSortDirection)
        _sortVariableRef = sortVariableRef
        _sortDirection = sortDirection
        _parent = parent
    End Sub

    Private ReadOnly _sortVariableRef As String
    Private ReadOnly _sortDirection As System.ComponentModel.ListSortDirection
    Private ReadOnly _parent As TableViewGridPresenter
    Public Function Compare(x As ItemItemPresenter, y As ItemItemPresenter) As Integer
        Dim xz As Integer
        ' Ancestry is checked before values, so a child never moves above its parent in either
        ' direction.
        If x.Item.IsDescendantOf(y.Item) Then
            xz = 1
        ElseIf y.Item.IsDescendantOf(x.Item) Then
            xz = -1
        ElseIf x.Item.Parent Is y.Item.Parent Then
            xz = InternalCompare(x.Item, y.Item)
        ElseIf x.Item.Root Is y.Item.Root Then
            'not the same parent but within the same root item, bubble until we've got common items.
            Dim x2 = x.Item
            ' Climbs until x2.Parent is the root; if both climb to the same child, InternalCompare
            ' gives 0 and the index tiebreak decides.
            Do Until x2.Parent.Parent Is Nothing
                x2 = x2.Parent
            Loop
            Dim y2 = y.Item
            Do Until y2.Parent.Parent Is Nothing
                y2 = y2.Parent
            Loop
            xz = InternalCompare(x2, y2)
        Else
            xz = InternalCompare(x.Item.Root, y.Item.Root)
        End If
        ' Equal keys keep their existing order in Items.
        If xz = 0 Then
            Return _parent.Items.IndexOf(x) - _parent.Items.IndexOf(y)
        End If
        Return xz
    End Function

    Private Function InternalCompare(x As Item, y As Item) As Integer
        Dim xz As String
        Dim yz As String
        ' Descending swaps the operands, so the comparisons below return the reversed order.
        If _sortDirection = System.ComponentModel.ListSortDirection.Ascending Then
            xz = GetValue(x)
            yz = GetValue(y)
        Else
            yz = GetValue(x)
            xz = GetValue(y)
        End If
        ' Both values must be numeric: "9" against "10" then gives -1, where String.Compare would
        ' put "10" first.
        If IsNumeric(xz) And IsNumeric(yz) Then
            Dim xddz As Double
            Dim yddz As Double
            If Double.TryParse(xz, xddz) And Double.TryParse(yz, yddz) Then
                Return xddz.CompareTo(yddz)
            Else
                Return String.Compare(xz, yz)
            End If
        Else
            Return String.Compare(xz, yz)
        End If
    End Function
    ''' <summary>
    ''' A missing item or variable reads as an empty string, so it compares as text and comes first
    ''' when ascending.
    ''' </summary>
    Private Function GetValue(i As Item) As String
        If i Is Nothing Then
            Return String.Empty
        End If
        Dim v = i(_sortVariableRef)
        If v Is Nothing Then
            Return String.Empty
        End If
        Return v.Value
    End Function

    Private Function Compare(x As Object, y As Object) As Integer Implements IComparer.Compare
        Dim xrow As ItemItemPresenter = x
        Dim yrow As ItemItemPresenter = y
        Dim vz = Compare(xrow, yrow)
        Return vz
    End Function
End Class
End Namespace
