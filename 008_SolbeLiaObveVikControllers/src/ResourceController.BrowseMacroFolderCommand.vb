' Lets the user pick the macro folder in a Windows Forms folder dialog and stores the chosen path
' on the controller's resource container. The command is enabled from construction, and execution
' does nothing while the controller or its container is Nothing.
Imports System.Windows
Imports SolbeLia.Wpf.Icons

Partial Public Class ResourceController

#Region "BrowseMacroFolderCommand"
  Public Class BrowseMacroFolderCommand
    Inherits ResourceControllerCommand

#Region "Constructors"
    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Browse", "Browse macro folder", New MacroFolderIcon())
      Me.CanExecute = True

    End Sub
#End Region

#Region "DoRedo"
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing Then
        Trace.WriteLine("Browsing macro folder...")
        ' With evaluates Controller.ResourceContainer once, so every .MacroFolderPath below reads
        ' and writes the same container that was just checked for Nothing.
        With Controller.ResourceContainer
          ' The Using block disposes the dialog after ShowDialog returns, whichever way the user
          ' closed it.
          Using fd As New Forms.FolderBrowserDialog()
            ' The current folder is preselected only if it still exists. Otherwise the dialog
            ' uses its own default.
            If IO.Directory.Exists(.MacroFolderPath) Then
              fd.SelectedPath = .MacroFolderPath
            End If
            If fd.ShowDialog() = Forms.DialogResult.OK Then
              ' Cancelling keeps the previous macro folder.
              .MacroFolderPath = fd.SelectedPath
            End If
          End Using
        End With
      End If
    End Sub
#End Region
  End Class
#End Region

End Class
