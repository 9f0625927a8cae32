''' <summary>
''' Builds a display string from Prefix, the integer zero-padded to at least NumberOfDigits digits,
''' and Suffix. GetFormattedValue first makes a format string such as "DWG-{0:00000}" and then
''' applies it, so 42 becomes "DWG-00042". With zero digits the number is left unpadded.
''' </summary>
Public Class NumberFormat

    Private _Prefix As String
    Private _Suffix As String
    Private _NumberOfDigits As Integer

    Public Property Prefix As String
        Get
            Return _Prefix
        End Get
        Set(value As String)
            _Prefix = value
        End Set
    End Property

    Public Property Suffix As String
        Get
            Return _Suffix
        End Get
        Set(value As String)
            _Suffix = value
        End Set
    End Property

    Public Property NumberOfDigits As Integer
        Get
            Return _NumberOfDigits
        End Get
        Set(value As Integer)
            _NumberOfDigits = value
        End Set
    End Property

    Public Function GetFormattedValue(number As Integer) As String
        Return String.Format(String.Format("{0}{{0:{1}}}{2}", Prefix, New String("0"c, NumberOfDigits), Suffix), number)
    End Function
End Class
