''' <summary>
''' Extension Truncate returns the value cut to its first maxLength characters; shorter strings come
''' back unchanged.
''' </summary>
Public Module StringExtensions
    <System.Runtime.CompilerServices.Extension()> _
    Public Function Truncate(ByRef value As String, maxLength As Integer) As String
        Truncate = value
        If Truncate.Length > maxLength Then
            Truncate = Truncate.Substring(0, maxLength)
        End If
    End Function
End Module
