' Turns a DataView into a collection of HierarchicalDataItem roots for one-way WPF binding. The
' shape depends on which column refs are set: a flat list of rows, a parent/child tree, or groups
' by a column's distinct values. Only the root level is built here, and each item resolves its own
' children lazily from the same view. A missing view, table or required column makes the binding
' leave the target unchanged.
Imports System.Globalization
Imports System.Windows.Data

<ValueConversion(GetType(DataView), GetType(HierarchicalDataItemCollection))>
Public Class HierarchicalDataConverter
    Implements IValueConverter

    Public Property IdColumnRef As String

    Public Property ParentColumnRef As String

    Public Property DisplayMemberColumnRef As String

    Public Property ValueColumnRef As String

    Public Property GroupColumnRef As String

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim view As DataView = TryCast(value, DataView)

        If view Is Nothing Then
            Return Binding.DoNothing
        End If

        If view.Table Is Nothing Then
            Return Binding.DoNothing
        End If

        Dim items = New HierarchicalDataItemCollection()


        ' Create Hierarchical View
        If (String.IsNullOrEmpty(_groupColumnRef) And String.IsNullOrEmpty(IdColumnRef) And String.IsNullOrEmpty(ParentColumnRef)) Then

            For Each row As DataRowView In view
                items.Add(New HierarchicalDataItem(row, _DisplayMemberColumnRef, _ValueColumnRef))
            Next

        Else


            ' Determine whether we are going to create heirarchical, or grouped view
            If String.IsNullOrEmpty(_groupColumnRef) Then

                ' Ensure mandatory columns are provided, if they are missing return nothing
                If Not (view.Table.Columns.Contains(_idColumnRef)) Then
                    Return Binding.DoNothing
                End If
                If Not (view.Table.Columns.Contains(_parentColumnRef)) Then
                    Return Binding.DoNothing
                End If


                Dim item As HierarchicalDataItem = Nothing
                ' resolve root rows
                Dim rootRows = From DataRowView As DataRowView In view
                                 Where String.IsNullOrEmpty(System.Convert.ToString(DataRowView(ParentColumnRef)))

                If rootRows.Count > 0 Then

                    For Each row In rootRows
                        item = New HierarchicalDataItem(row, _idColumnRef, _parentColumnRef, _displayMemberColumnRef, _valueColumnRef)
                        items.Add(item)
                    Next
                End If


            Else
                ' Ensure mandatory columns are provided, if they are missing return nothing
                If Not (view.Table.Columns.Contains(_groupColumnRef)) Then
                    Return Binding.DoNothing
                End If

                ' resolve root rows
                Dim rootGroups = (From DataRowView As DataRowView In view
                                      Select DataRowView(_groupColumnRef)).Distinct()


                For Each rootGroup In rootGroups
                    Dim groupKey = rootGroup
                    items.Add(New HierarchicalDataItem(view, groupKey, _groupColumnRef, _displayMemberColumnRef, _valueColumnRef))
                Next
            End If

        End If

        Return items
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack

        ' Conversion is one-way, so edits in the tree are never written back.
        Return Binding.DoNothing

    End Function

End Class
