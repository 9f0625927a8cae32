Imports System.Collections.ObjectModel

''' <summary>
''' A collection of <see cref="DataFilter"/> objects.
''' </summary>
Public Class DataFilterCollection
    Inherits ObservableCollection(Of DataFilter)

    ''' <summary>
    ''' Event raised when the collection has changed.
    ''' </summary>
    Public Event Changed As EventHandler

    ''' <summary>
    ''' Raises the <see cref="Changed"/> event for providers.
    ''' </summary>
    ''' <param name="e">The <see cref="EventArgs"/> that contains the event data.</param>
    Protected Overridable Sub OnChanged(e As EventArgs)
        RaiseEvent Changed(Me, e)
    End Sub

    ''' <summary>
    ''' Added filters are hooked and removed ones unhooked, so only filters in the collection
    ''' trigger Changed.
    ''' </summary>
    Protected Overrides Sub OnCollectionChanged(e As Specialized.NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)
        If e.NewItems IsNot Nothing Then
            For Each change In e.NewItems
                Dim dataFilter As DataFilter = CType(change, DataFilter)
                AddHandler dataFilter.ValueChanged, AddressOf ValueChangedHandler
            Next
        End If
        If e.OldItems IsNot Nothing Then
            For Each change In e.OldItems
                Dim dataFilter As DataFilter = CType(change, DataFilter)
                RemoveHandler dataFilter.ValueChanged, AddressOf ValueChangedHandler
            Next
        End If
        'fire changed once even if just the one value changed 
        OnChanged(EventArgs.Empty)
    End Sub

    Protected Overrides Sub ClearItems()
        For Each dataFilter In Me
            RemoveHandler dataFilter.ValueChanged, AddressOf ValueChangedHandler
        Next
        MyBase.ClearItems()
    End Sub

    Private Sub ValueChangedHandler(sender As Object, e As EventArgs)
        OnChanged(EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Converts to a string suitable for use as a <see cref="System.Data.DataView.RowFilter"/>.
    ''' </summary>
    ''' <returns>String with DataColumn filters.</returns>
    Public Overrides Function ToString() As String
        Dim sb As New Text.StringBuilder
        For Each column In Me
            sb.Append(column.ToString)
            ' Terms are joined with " and ", so two filters give "A='x' and B='y'". An empty
            ' collection gives an empty string.
            If IndexOf(column) < Count - 1 Then
                sb.Append(" and ")
            End If
        Next
        Return sb.ToString
    End Function

End Class
