' Wraps the inherited directory-browse command behind an OK/Cancel warning, so the license
' directory only changes after the user confirms that existing license files must be copied.
Imports System.Windows
Imports SolbeLia.Library.Application

Public Class ChangeLicenseDirectoryCommand : Inherits BrowseForDirectoryCommand

    Public Sub New(localizationPath As String)
        MyBase.New(Nothing, localizationPath)
    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        Dim message = "If you have products already activated," & vbCrLf & _
            "please be sure to copy your license files to the new location."

        ' Cancel is the default button, so pressing Enter does not go ahead.
        Dim result = MessageBox.Show(message, "Warning", MessageBoxButton.OKCancel, MessageBoxImage.Warning, MessageBoxResult.Cancel)

        If result = MessageBoxResult.OK Then
            MyBase.DoExecute(parameter)

        End If
    End Sub
End Class
