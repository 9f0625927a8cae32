' Menu command, registered under a fixed debug-group key, that launches ProfileEditor.exe from the
' folder of the assembly that holds its type.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports System.IO

Public Class StartProfileEditorCommand
    Inherits ApplicationMenuItem

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, applicationPresenter, "MainUserInterface.CommandTabs.DebugTab.DebugModesGroup.StartProfileEditorCommand")
        CanExecute = True
    End Sub


    Protected Overrides Sub DoExecute(parameter As Object)

        MyBase.DoExecute(parameter)

        Dim location = Path.GetDirectoryName(MyClass.[GetType]().Assembly.Location)
        ' Process.Start throws when the file cannot be found in that folder, and by then the base
        ' execution has already run.
        Process.Start(New ProcessStartInfo(String.Format("{0}\ProfileEditor.exe", location)))

    End Sub


End Class
