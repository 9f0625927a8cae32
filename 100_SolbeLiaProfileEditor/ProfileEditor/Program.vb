Imports System.Windows

''' <summary>
''' ProfileEditor.exe [profile]: creates the host and the application, opens the profile given on
''' the command line in the profile editor mode and shows the main window.
''' </summary>
Public Module Program

    <STAThread>
    Public Sub Main(args As String())
        Dim wpfApplication As New System.Windows.Application With {.ShutdownMode = ShutdownMode.OnMainWindowClose}
        Dim host As New ProfileEditorHost()
        Dim application As New SolbeLia.ProfileEditor.Application(host)
        host.Application = application

        application.InitializeApplication()
        If args.Length > 0 Then application.ActivateProfileEditorMode(args(0))
        If application.MainUserInterface Is Nothing Then
            Console.Error.WriteLine("No main window: the host has no user interface for the application.")
        Else
            application.MainUserInterface.Show()
            wpfApplication.Run()
        End If
        application.TerminateApplication()
        application.Dispose()
    End Sub

End Module
