' Keeps resource errors in an observable list and flags whether they still need attention. Handled
' starts True and becomes False after any add, remove, replace, move or clear.
Imports System.Collections.ObjectModel
Imports System.Collections.Specialized
Imports System.ComponentModel

Public Class ResourceErrorCollection
    Inherits ObservableCollection(Of ResourceError)

    Public Sub New()
        MyBase.New()
    End Sub

    Private _handled As Boolean = True
    Public Property Handled() As Boolean
        Get
            Return _handled
        End Get
        Set(value As Boolean)
            ' PropertyChanged fires only on an actual change, so repeated False assignments stay
            ' silent.
            If _handled <> value Then
                _handled = value
                Me.OnPropertyChanged(New PropertyChangedEventArgs("Handled"))
            End If
        End Set
    End Property

    Protected Overrides Sub OnCollectionChanged(e As NotifyCollectionChangedEventArgs)
        MyBase.OnCollectionChanged(e)
        ' Runs after the base raises CollectionChanged, so listeners see the item change before
        ' the Handled change.
        Me.Handled = False
    End Sub

End Class
