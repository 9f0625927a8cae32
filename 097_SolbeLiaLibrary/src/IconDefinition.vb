''' <summary>
''' Holds an icon image path and its original file name, which ToString returns.
''' </summary>
Public Class IconDefinition

    Public Property OriginalFileName As String
    Public Property Path As String

    Public Overrides Function ToString() As String
        Return Me.OriginalFileName
    End Function

End Class
