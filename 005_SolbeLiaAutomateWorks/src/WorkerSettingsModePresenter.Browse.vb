Imports System.ComponentModel
Imports SolbeLia.Library.Application

Partial Public Class WorkerSettingsModePresenter

    ''' <summary>
    ''' A folder chosen in the dialog becomes the worker's root folder.
    ''' </summary>
    Private Sub _browseForWorkerRootDirectoryCommand_Executed(sender As Object, e As EventArgs)
        If DirectCast(e, DialogResultEventArgs).Result = Windows.Forms.DialogResult.OK Then
            OnPropertyChanged(New PropertyChangedEventArgs(NameOf(WorkerRootDirectoryName)))
            UserMadeChanges()
        End If
    End Sub

End Class
