' Holds an ordered, indexable list of assembly references without extra rules.
Imports System.Collections.ObjectModel

Public Class AssemblyReferenceCollection
    Inherits Collection(Of AssemblyReference)

    Public Sub New()
    End Sub
End Class
