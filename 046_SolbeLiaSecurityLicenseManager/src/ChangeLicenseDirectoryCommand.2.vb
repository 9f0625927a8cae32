' Adds a warning to the library's browse-for-directory command: the user is reminded to copy
' existing license files, and the folder picker opens only if they confirm.
Imports SolbeLia.Library.Application
Imports System.Windows

Public Class ChangeLicenseDirectoryCommand
    Inherits Library.Application.BrowseForDirectoryCommand

#Region "Construction"

    Public Sub New(localizationPath As String)
        MyBase.New(localizationPath)

    End Sub

#End Region

#Region "Overrides"

    Protected Overrides Sub DoExecute(parameter As Object)

        Dim message As String = "If you have products already activated," & vbCrLf & "please be sure to copy your license files to the new location."

        ' Cancel is the default result, so only an explicit OK reaches the base command.
        Dim result As MessageBoxResult = MessageBox.Show(message, "Warning", MessageBoxButton.OKCancel,
                                                         MessageBoxImage.Exclamation, MessageBoxResult.Cancel)

        If result = MessageBoxResult.OK Then
            MyBase.DoExecute(parameter)
        End If
    End Sub

#End Region

End Class
