' Keeps script methods in a list that raises change notifications when edited.
Imports System.Collections.ObjectModel

Public Class MethodCollection
    Inherits ObservableCollection(Of Method)

    Public Sub New()
        MyBase.New()
    End Sub
End Class
