Imports System.Collections.ObjectModel
Imports System.Windows.Markup

''' <summary>
''' Collection of data grid columns.
''' </summary>

<ContentProperty("Content")> _
Public Class DataGridColumnCollection
    Inherits ObservableCollection(Of System.Windows.Controls.DataGridColumn)

    Public Property Content() As System.Collections.IList
        Get
            ' Returns this collection itself, so adding to the returned list adds columns here.
            Return Me
        End Get
        Set(ByVal value As System.Collections.IList)
            Dim column As System.Windows.Controls.DataGridColumn
            ' Setting appends without clearing first, and silently drops entries that are not data
            ' grid columns.
            For Each obj As Object In value
                column = TryCast(obj, System.Windows.Controls.DataGridColumn)
                If column IsNot Nothing Then
                    Me.Add(column)
                End If
            Next
        End Set
    End Property
End Class
