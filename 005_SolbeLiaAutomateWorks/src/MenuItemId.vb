''' <summary>
''' Names of the menu items the CAD add-in binds its callbacks to.
''' </summary>
Public NotInheritable Class MenuItemId

    Private Sub New()
    End Sub

    Public Const ShowHelp As String = "MainUserInterface.SolidWorksHelpMenu.ShowHelpCommand"

End Class
