Imports SolbeLia.ObveVik.Profile

Namespace SolbeLia.ObveVik
''' <summary>
''' Implements a comparer to sort Items on a variable value, optionally reversed.
''' </summary>
Public Class ItemComparer
    Implements System.Collections.IComparer
  Private _parent As TableViewGridPresenter
    Private _sortVariableRef As String
    Private _sortDirection As System.ComponentModel.ListSortDirection

    ''' <summary>
    ''' Creates Item sort comparer.
    ''' </summary>
    ''' <param name="sortVariableRef">The variable to sort on.</param>
    ''' <param name="sortDirection">The sort direction.</param>
    Public Sub New(parent As TableViewGridPresenter, sortVariableRef As String, sortDirection As System.ComponentModel.ListSortDirection)
        Me._sortVariableRef = sortVariableRef
        Me._sortDirection = sortDirection
      _parent = parent
    End Sub

  Public Function Compare(x As ItemItemPresenter, y As ItemItemPresenter) As Integer

    'Test to see if the same item... compare on value differences in different Items..
    Dim k As Integer
    ' Descendants always sort after their ancestors, so each hierarchy group stays under its
    ' parent whatever the sort value.
    If x.Item.IsDescendantOf(y.Item) Then
      k = 1 'x is a descendant of y so x is greater_
    ElseIf y.Item.IsDescendantOf(x.Item) Then
      k = -1
    ElseIf x.Item.Parent Is y.Item.Parent Then
      ' Two items in the same cluster - if different sort.
      k = InternalCompare(x.Item, y.Item)
    ElseIf x.Item.Root Is y.Item.Root Then

      ' Find the item on the level that these two item belongs to. This guarentees we only compare items that
      ' have a common ancestor which is not the top level.
      Dim u As Item = x.Item
      ' Climbs until the parent is the root, so u and v are the top-level children on each branch
      ' and whole groups are compared.
      While u.Parent.Parent IsNot Nothing
        u = u.Parent
      End While
      Dim v As Item = y.Item
      While v.Parent.Parent IsNot Nothing
        v = v.Parent
      End While
      k = InternalCompare(u, v)
    Else
      'compare top level..
      k = InternalCompare(x.Item.Root, y.Item.Root)
    End If
    ' Equal sort values fall back to the current grid position, so a manual order within a group
    ' is kept.
    If k = 0 Then
      'So that users can reorder items in a group but without specifing a user variable....
      k = _parent.Items.IndexOf(x) - _parent.Items.IndexOf(y)
      Return k
    Else
      Return k
    End If
  End Function


  ''' <summary>
  ''' Compare Items.
  ''' </summary>
  ''' <param name="x">First Item to compare.</param>
  ''' <param name="y">Second Item to compare.</param>
  ''' <returns>
  ''' <para>A signed integer that indicates the relative values of x and y, as shown in the following table.</para>
  ''' <para>Less than zero     - x is less than y.</para>
  ''' <para>Zero                - x equals y.</para>
  ''' <para>Greater than zero   - x is greater than y.</para>
  ''' </returns>
  Private Function InternalCompare(x As Item, y As Item) As Integer
    Dim xval As String
    Dim yval As String
    ' Descending swaps the values instead of negating the result, so the numeric and string
    ' branches both reverse.
    If _sortDirection = System.ComponentModel.ListSortDirection.Ascending Then
      xval = GetValue(x)
      yval = GetValue(y)
    Else
      yval = GetValue(x)
      xval = GetValue(y)
    End If
    ' Numbers compare by value only when both sides are numeric, so "10" sorts after "9"; a mixed
    ' or text pair compares as strings.
    If IsNumeric(xval) And IsNumeric(yval) Then
      Dim dx As Double
      Dim dy As Double
      If Double.TryParse(xval, dx) And Double.TryParse(yval, dy) Then
        Return dx.CompareTo(dy)
      Else
        'hmmm, try string comparison
        Return String.Compare(xval, yval)
      End If
    Else
      Return String.Compare(xval, yval)
    End If
  End Function

  ''' <summary>
  ''' Gets string value from Item profile for sort variable. 
  ''' </summary>
  ''' <param name="i">Item to lookup</param>
  ''' <returns>Profile value or String.Empty if variable not in profile.</returns>
  Private Function GetValue(ByVal i As Item) As String
    ' A missing item or variable gives an empty string, which is not numeric and sorts first when
    ' ascending.
    If i Is Nothing Then Return String.Empty
    Dim v = i.Item(_sortVariableRef)
    If v Is Nothing Then ' Item has no variable.
      Return String.Empty
    Else
      Return v.Value
    End If
  End Function

  ''' <summary>
  ''' Compare Items.
  ''' </summary>
  ''' <param name="x">First Item to compare.</param>
  ''' <param name="y">Second Item to compare.</param>
  ''' <returns>
  ''' <para>A signed integer that indicates the relative values of x and y, as shown in the following table:</para>
  ''' <para>Less than zero     - x is less than y.</para>
  ''' <para>Zero                - x equals y.</para>
  ''' <para>Greater than zero   - x is greater than y.</para>
  ''' </returns>
  Private Function CompareOld(ByVal x As Object, ByVal y As Object) As Integer Implements System.Collections.IComparer.Compare
    ' DirectCast throws if either argument is not an ItemItemPresenter.
    Dim left As ItemItemPresenter = DirectCast(x, ItemItemPresenter)
    Dim right As ItemItemPresenter = DirectCast(y, ItemItemPresenter)
    Dim retVal As Integer = Compare(left, right)
    Return retVal
  End Function
End Class
End Namespace
