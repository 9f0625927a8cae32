' Runs the macro file currently selected on the controller's resource container. It first checks
' that a path is set and that the file exists on disk, and otherwise reports the problem in a
' message box titled "ObveVik". Nothing happens, and no message appears, while the controller or
' its container is Nothing.
Imports System.Windows
Imports SolbeLia.Wpf.Icons

Partial Public Class ResourceController

#Region "Document Commands"

#Region "RunSelectedMacroCommand"
  Public Class RunSelectedMacroCommand
    Inherits ResourceControllerCommand

#Region "Constructors"
    Friend Sub New(ByVal controller As ResourceController)
      MyBase.New(controller, "Run", "Run selected macro", New RunMacroIcon())
      Me.CanExecute = True

    End Sub
#End Region

#Region "DoRedo"
    Protected Overrides Sub DoExecute(ByVal parameter As Object)
      MyBase.DoExecute(parameter)
      If Controller IsNot Nothing AndAlso Controller.ResourceContainer IsNot Nothing Then
        ' The trace line is written before the selection is checked, so it also appears when only
        ' a message box follows.
        Trace.WriteLine("Running selected macro...")
        With Controller.ResourceContainer
          ' An empty selection and a missing file get separate messages. RunMacro gets empty
          ' strings for its other two arguments.
          If Not String.IsNullOrEmpty(.SelectedMacroFile) Then
            ' File.Exists returns False for a path that names a directory, so a folder path
            ' selected here also leads to the error message.
            If IO.File.Exists(.SelectedMacroFile) Then
              .RunMacro(.SelectedMacroFile, "", "")
            Else
              MessageBox.Show("The selected macro file does not exist.", "ObveVik", MessageBoxButton.OK, MessageBoxImage.Error)
            End If
          Else
            MessageBox.Show("No macro file selected.", "ObveVik", MessageBoxButton.OK, MessageBoxImage.Exclamation)
          End If
        End With
      End If
    End Sub
#End Region
  End Class
#End Region

#End Region

End Class
