' Adds a menu command that starts an updater program expected in the same folder as the assembly,
' and enables the command only if that file existed when the command was built.
Imports System.IO
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
Public Class CheckForUpdatesCommand
  Inherits ApplicationMenuItem

  Private ReadOnly _updaterPath As String

  Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter, Optional updaterFileName As String = "updater.exe")
    MyBase.New(parent, applicationPresenter)
    ' GetType returns the runtime type, so the folder searched is that of the most-derived class's
    ' assembly.
    _updaterPath = Path.GetDirectoryName(MyBase.GetType().Assembly.Location) & Path.DirectorySeparatorChar & updaterFileName

    ' Availability is checked only once, here. DoExecute checks again in case the file has gone.
    If File.Exists(_updaterPath) Then CanExecute = True Else CanExecute = False

  End Sub

  Protected Overrides Sub DoExecute(parameter As Object)
    MyBase.DoExecute(parameter)
    ' Starts the updater without waiting for it, after the base execution has run.
    If File.Exists(_updaterPath) Then Process.Start(_updaterPath)
  End Sub

End Class
End Namespace
