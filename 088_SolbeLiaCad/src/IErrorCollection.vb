''' <summary>
''' The COM face of an ErrorCollection.
''' </summary>
Public Interface IErrorCollection
End Interface
