' Opens the compiled help file stored beside the application's assembly by handing its path to the
' shell, and enables the command only when that file exists.
Imports System.IO

Public Class ShowHelpCommand
    Inherits ServicePresenterCommand

#Region "Construction"

    Public Sub New(parent As ServicePresenter)
        MyBase.New(parent, "Help Topics", "Save changes")
        ' Existence is checked once here, so CanExecute reflects the folder as it was when the
        ' command was built.
        If GetHelpFile() Is Nothing Then
            CanExecute = False
        Else
            CanExecute = True
        End If
    End Sub

#End Region

#Region "Execute"

    Protected Overrides Sub DoExecute(parameter As Object)
        ShowHelpTopics()
    End Sub

    Public Sub ShowHelpTopics()
        Dim helpFile As FileInfo = GetHelpFile()
        ' The file is looked up again, so one removed after construction is skipped instead of
        ' being passed to Process.Start.
        If helpFile IsNot Nothing Then
            Dim process As Process = Process.Start(helpFile.FullName)
        End If
    End Sub

    Private Function GetHelpFile() As FileInfo
        ' Example: an assembly at C:\App\LM.exe gives C:\App\LicenseManager.chm.
        Dim compiledHelpFilePath As String = String.Format("{0}\{1}", Path.GetDirectoryName(Me.GetType().Assembly.Location), helpFileName)

        Dim fileInfo As New FileInfo(compiledHelpFilePath)

        If fileInfo.Exists Then
            Return fileInfo
        End If

        Return Nothing
    End Function

#End Region

#Region "Member Variables"

    Private Const helpFileName As String = "LicenseManager.chm"

#End Region

End Class
