' Attribute that records a default name for the member it marks.
Namespace SolbeLia.ObveVik
Public Class IsEnumeratedCollectionAttribute
    Inherits Attribute

    Public Sub New(defaultName As String)
        Me.DefaultName = defaultName
    End Sub

    Public Property DefaultName As String
End Class
End Namespace
