''' <summary>
''' Ordered icon list, which the toolbar generator draws left to right.
''' </summary>
Public Class IconSet

    Public Property Icons As New List(Of IconDefinition)

End Class
