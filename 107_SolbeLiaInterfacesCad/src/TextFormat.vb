''' <summary>
''' Text format of a document user preference.
''' </summary>
Public Class TextFormat
End Class
