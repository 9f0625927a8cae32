''' <summary>
''' Parameter library rule that matches a parameter path against a value, with a case flag. ToString
''' writes the "{Parameter} {flag} = path = value" text that LibraryRule.Parse reads back, while
''' DisplayName gives the readable "path = value (Case ...)" form instead.
''' </summary>
Public Class ParameterRuleInfo
    Inherits LibraryRule

    Public ParameterPath As String
    Public ParameterValue As String
    Public IsCaseInsentive As Boolean
    Public Overrides Function ToString() As String
        Const ParameterRuleLabel As String = "{Parameter}"
        Return ParameterRuleLabel & " {" & IsCaseInsentive & "} = " & ParameterPath & " = " & ParameterValue
    End Function

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Dim name As String = ParameterPath & " = " & ParameterValue
            If IsCaseInsentive Then
                name = name & " (Case insensitive)"
            Else
                name = name & " (Case sensitive)"
            End If
            Return name
        End Get
    End Property
End Class
