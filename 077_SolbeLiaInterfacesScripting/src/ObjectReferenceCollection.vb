Imports System.Collections.ObjectModel

''' <summary>
''' Accepts duplicates and Nothing entries, and raises no change events.
''' </summary>
Public Class ObjectReferenceCollection
    Inherits Collection(Of ObjectReference)

    Public Sub New()
        MyBase.New()
    End Sub
End Class
