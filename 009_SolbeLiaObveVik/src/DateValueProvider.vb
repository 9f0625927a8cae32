' Turns a date into a string using one format pattern fixed at construction. The pattern is
' applied with the current culture, so month names and separators follow the running thread's
' culture settings. Both interface methods format through GetFormatted.
Imports System.Globalization

Namespace SolbeLia.ObveVik
    Public Class DateValueProvider
        Implements IDateDefaultValueProvider

        ''' <summary>
        ''' Pattern used by GetTodayDate and GetDate. It is set only in the constructor.
        ''' </summary>
        Private _format As String

        Public Sub New(ByVal format As String)
            _format = format
        End Sub

        Public Function GetTodayDate() As String Implements IDateDefaultValueProvider.GetTodayDate
            ' Reads the local clock on each call, so two calls can return different strings.
            Return GetFormatted(DateTime.Now, _format)
        End Function

        Public Function GetFormatted(d As DateTime, format As String) As String
            ' Current culture rather than invariant culture, so the same pattern can give
            ' different text on differently configured machines.
            Return d.ToString(format, CultureInfo.CurrentCulture)
        End Function

        Public Function GetDate(d As DateTime) As String Implements IDateDefaultValueProvider.GetDate
            Return GetFormatted(d, _format)
        End Function

    End Class
End Namespace
