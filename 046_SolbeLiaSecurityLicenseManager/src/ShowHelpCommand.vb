' Opens LicenseManager.chm from the running assembly's folder, handing the file to the shell to
' launch with its associated viewer. The command is disabled when the file is absent at
' construction.
Imports System.IO
Imports System.Diagnostics
Imports SolbeLia.Library

Public Class ShowHelpCommand : Inherits ServicePresenterCommand
    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Help Topics", "Save changes")

        ' Availability is checked once here; a help file added later does not enable the command.
        If GetHelpFile() Is Nothing Then
            Me.CanExecute = False
        Else
            Me.CanExecute = True
        End If

    End Sub

    Protected Overrides Sub DoExecute(parameter As Object)
        ShowHelpTopics()

    End Sub
    Public Sub ShowHelpTopics()
        Dim helpFile = GetHelpFile()
        ' Checked again at run time in case the file was removed after construction.
        If helpFile IsNot Nothing Then
            Process.Start(helpFile.FullName)
        End If

    End Sub

    Private Function GetHelpFile() As FileInfo
        Dim helpFileName = String.Format("{0}\{1}", Path.GetDirectoryName(Me.GetType().Assembly.Location), "LicenseManager.chm")
        Dim helpFile = New FileInfo(helpFileName)
        If helpFile.Exists Then
            Return helpFile
        Else
            Return Nothing
        End If
    End Function
End Class
