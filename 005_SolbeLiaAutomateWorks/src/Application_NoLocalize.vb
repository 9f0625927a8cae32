''' <summary>
''' Product names that are never translated: the registry key names and the help file.
''' </summary>
Friend NotInheritable Class Application_NoLocalize

    Private Sub New()
    End Sub

    Public Const AutomateWorks As String = "AutomateWorks 6"
    Public Const AutomateWorks_SubKey As String = "GarneRia Software"
    Public Const AutomateWorksHtmlHelpName As String = "Documentation\AutomateWorks.chm"

End Class
