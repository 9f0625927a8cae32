' Holds an ordered, indexable list of parameter descriptions without extra rules.
Imports System.Collections.ObjectModel

Public Class ParameterCollection
    Inherits Collection(Of Parameter)

    Public Sub New()
    End Sub

End Class
