' Represents an item by a non-empty string id. Equality and hashing depend only on that id, so
' presenters with the same id match as set members or dictionary keys. The two small classes give
' an observable list of presenters and a string-keyed lookup of them.
Imports SolbeLia.Library

Public Class ItemPresenter
    Inherits PresenterBase

#Region " Private Fields "

    Private _id As String
    Private _referencedItems As ItemReferenceCollection

#End Region  'Private Fields
#Region " Friend Constructor "

    Friend Sub New(id As String)
        ' Rejecting Nothing and "" here keeps GetHashCode and Equals from dereferencing a null id.
        If String.IsNullOrEmpty(id) Then Throw New ArgumentException("id is null or empty.")
        _id = id
    End Sub

#End Region  'Friend Constructor
#Region " Public Properties "

    Public ReadOnly Property Id As String
        Get
            Return _id
        End Get
    End Property

    Public ReadOnly Property ReferencedItems As ItemReferenceCollection
        Get
            Return _referencedItems
        End Get
    End Property

#End Region  'Public Properties
#Region " Public Methods "

    Public Overrides Function GetHashCode() As Integer
        Return _id.GetHashCode
    End Function

    Public Overrides Function Equals(obj As Object) As Boolean
        Dim i As ItemPresenter = TryCast(obj, ItemPresenter)

        If i Is Nothing Then Return False

        ' String.Equals is ordinal and case-sensitive, so "A1" and "a1" are different items.
        Return _id.Equals(i._id)
    End Function

#End Region  'Public Methods
#Region " Private Methods "

#End Region  'Private Methods

End Class

Public Class ItemPresenterCollection
    Inherits System.Collections.ObjectModel.ObservableCollection(Of ItemPresenter)
End Class

Public Class ItemDictionary
    Inherits Dictionary(Of String, ItemPresenter)
End Class
