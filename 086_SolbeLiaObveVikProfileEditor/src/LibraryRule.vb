''' <summary>
''' Parses rule text into a FolderRuleInfo or ParameterRuleInfo, reading back the forms their
''' ToString methods write, and gives every rule a DisplayName that defaults to ToString. Text is
''' split on "=": a folder rule needs exactly two parts and a parameter rule three, so a path or
''' value containing "=" yields Nothing, as does empty or unrecognized text. For "{Parameter} {True}
''' = A = B", the last "{" in the first part gives "{True}", whose inner text parses to True; an
''' unparsable flag becomes False.
''' </summary>
Public Class LibraryRule


    Public Shared Function Parse(ByVal s As String) As LibraryRule

        If Not String.IsNullOrEmpty(s) Then

            Const START_FOLDER_RULE As String = "{Folder}"
            Const START_PARAMETER_RULE As String = "{Parameter}"

            If s.Trim.StartsWith(START_PARAMETER_RULE) Then
                Dim parts = s.Split("="c)
                If parts.Count() = 3 Then
                    Dim info = New ParameterRuleInfo
                    Dim ix As Integer = parts(0).LastIndexOf("{"c)
                    Dim cases As String = parts(0).Substring(ix).Trim()
                    Dim case1 = cases.Trim().Substring(1, cases.Length - 2)
                    Dim caseResult As Boolean = False
                    Boolean.TryParse(case1, caseResult)

                    Dim paramterRule As String = parts(1).Trim
                    Dim valueRule As String = parts(2).Trim
                    info.ParameterPath = paramterRule
                    info.ParameterValue = valueRule
                    info.IsCaseInsentive = caseResult
                    Return info
                End If
            ElseIf s.Trim.StartsWith(START_FOLDER_RULE) Then
                Dim parts = s.Split("="c)
                If parts.Count() = 2 Then
                    Dim info = New FolderRuleInfo
                    Dim folderPath As String = parts(1).Trim
                    info.FolderPath = folderPath
                    Return info
                End If
            End If


        End If
        Return Nothing
    End Function

    Public Overridable ReadOnly Property DisplayName As String
        Get
            Return ToString()
        End Get

    End Property
End Class
