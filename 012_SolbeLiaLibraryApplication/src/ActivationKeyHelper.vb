' Removes hyphens from activation keys longer than 30 characters that start with A or B in either
' case; every other key is returned unchanged.
Namespace SolbeLia.Library.Application
    Public Class ActivationKeyHelper

        Public Shared Function TrimActivationKey(key As String) As String
            If key.Length > 30 AndAlso (key.ToUpperInvariant.StartsWith("A") Or key.ToUpperInvariant.StartsWith("B")) Then
                Return key.Replace("-", String.Empty)
            Else
                Return key
            End If
        End Function

    End Class
End Namespace
