''' <summary>
''' The reference tree read by an IDocumentReferenceIterator, the number of references read and
''' the errors met on the way.
''' </summary>
Public Class ReferenceIteratorResult
    Private ReadOnly _rootReference As IDocumentReference
    Private ReadOnly _count As Integer
    Private ReadOnly _exceptions As IEnumerable(Of Exception)

    Public Sub New(ByVal rootReference As IDocumentReference, ByVal count As Integer, ByVal exceptions As IEnumerable(Of Exception))
        _rootReference = rootReference
        _count = count
        _exceptions = exceptions
    End Sub

    Public ReadOnly Property RootReference As IDocumentReference
        Get
            Return _rootReference
        End Get
    End Property

    Public ReadOnly Property Count As Integer
        Get
            Return _count
        End Get
    End Property

    Public ReadOnly Property Exceptions As IEnumerable(Of Exception)
        Get
            Return _exceptions
        End Get
    End Property
End Class
