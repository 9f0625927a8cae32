' Represents one reference to an ItemPresenter together with a change-notifying Count. Identity
' comes entirely from the referenced item, so two references to items with the same id are equal
' regardless of their counts. The collection and dictionary classes group these references in the
' same way as the item types.
Imports System.ComponentModel
Imports SolbeLia.Library

Public Class ItemReferencePresenter
    Inherits PresenterBase

#Region " Private Fields "

    Private _referencedItem As ItemPresenter
    Private _count As Integer

#End Region  'Private Fields
#Region " Friend Constructor "

    Friend Sub New(referencedItem As ItemPresenter)
        _referencedItem = referencedItem
    End Sub

#End Region  'Friend Constructor
#Region " Public Properties "

    Public ReadOnly Property ReferencedItem As ItemPresenter
        Get
            Return _referencedItem
        End Get
    End Property

    Public Property Count As Integer
        Get
            Return _count
        End Get
        Set(value As Integer)
            ' Notification fires only on an actual change: setting 3 when Count is already 3
            ' raises nothing, while changing 3 to 4 raises PropertyChanged for "Count".
            If Not (_count = value) Then
                _count = value
                OnPropertyChanged(New PropertyChangedEventArgs("Count"))
            End If
        End Set
    End Property

#End Region  'Public Properties
#Region " Public Methods "

    Public Overrides Function GetHashCode() As Integer
        ' The hash is the referenced item's hash, which is its id's hash, so it agrees with Equals
        ' below.
        Return _referencedItem.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim r As ItemReferencePresenter = TryCast(obj, ItemReferencePresenter)

        If r Is Nothing Then Return False

        ' Count takes no part in equality: references with counts 1 and 5 to the same item are
        ' equal.
        Return _referencedItem.Equals(r._referencedItem)
    End Function

#End Region  'Public Methods
#Region " Private Methods "

#End Region  'Private Methods

End Class

Public Class ItemReferenceCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ItemReferencePresenter)
End Class

Public Class ItemReferenceDictionary
    Inherits Dictionary(Of String, ItemReferencePresenter)
End Class
