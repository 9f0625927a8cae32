Imports System.Windows
Imports Editor = SolbeLia.ObveVik.ProfileEditor
Imports SolbeLia.EnterpriseLibrary
Imports System.Runtime.InteropServices
Imports SolidWorks.Interop.sldworks
Imports Visuals = SolbeLia.ObveVik.ProfileEditor.Controls
Imports Library = SolbeLia.Library

''' <summary>
''' Interaction logic for Application.xaml
''' </summary>
Partial Public Class Application
    Private _profileToLoadOnStartUp As String

    ''' <summary>
    ''' Saves settings, then strings only if they changed, then registry values. All three share
    ''' one Try, so a failure skips the steps after it, and it is only traced so closing the app
    ''' is never blocked.
    ''' </summary>
    Private Sub Application_Exit(ByVal sender As Object, ByVal e As System.Windows.ExitEventArgs) Handles Me.Exit
        Try
            Settings.Save()
            If Editor.Strings.HasChanges Then Editor.Strings.Save()
            Editor.RegistrySettings.WriteToRegistry()
        Catch ex As Exception
            Trace.WriteLine("Failed to save settings and/or strings: " & ex.Message)
        End Try


    End Sub

    ''' <summary>
    ''' The profile editor request.
    ''' </summary>
    ''' <remarks>
    ''' Provides convenient access to the profile editor.
    ''' </remarks>
    Friend ReadOnly Property Editor As ProfileEditor
        Get
            ' The instance declared under the key "Editor" in Application.xaml. MainWindow
            ' reads the same key, so both work on one shared editor.
            Return CType(Me.Resources("Editor"), ProfileEditor)
        End Get
    End Property

    ''' <summary>
    ''' The settings object.
    ''' </summary>
    ''' <remarks>
    ''' Exposes the <see cref="MySettings"/> object used in this application.
    ''' </remarks>
    Friend ReadOnly Property Settings() As MySettings
        Get
            Return CType(Me.Resources("Settings"), MySettings)

        End Get
    End Property

    ''' <summary>
    ''' Gets the path of the profile to load on start-up.
    ''' </summary>
    ''' <value>The path of the profile given on the command line.</value>
    Public ReadOnly Property ProfileToLoadOnStartUp() As String
        Get
            Return _profileToLoadOnStartUp
        End Get
    End Property


    Private Sub Application_Startup(ByVal sender As Object, ByVal e As StartupEventArgs) Handles Me.Startup
        SolbeLia.EnterpriseLibrary.Configuration.Load(Me.GetType.Assembly)
        'Get from commandline
        Library.Resources.ResourceStringExtension.Strings = Editor.Strings
        ' Set in Startup, which runs before the StartupUri window is created, so resource
        ' strings in the window's XAML resolve against the editor's strings.
        Library.Resources.ResourceStringConverter.Strings = Editor.Strings
        ' Only the first argument is used. The path is not checked here; Window_Loaded checks
        ' that the file exists.
        If e.Args.Length > 0 Then
            _profileToLoadOnStartUp = e.Args(0)
        End If
        GetObveVikAddIn()
        GetCustomPropertyNames()
    End Sub

    ''' <summary>
    ''' Gets the ObveVik add-in via the SOLIDWORKS interop.
    ''' </summary>
    ''' <remarks>This will work if ObveVik is running and loads this add-in.</remarks>
    Private Sub GetObveVikAddIn()
        Try
            'Get an running instance of SolidWorks and retrieve
            'the add-in object
            Dim swApp As SldWorks

            ' GetActiveObject throws when no SOLIDWORKS instance is registered as running. The
            ' Catch then leaves ObveVikAddIn unset.
            swApp = Marshal.GetActiveObject("SldWorks.Application")
            If swApp Is Nothing Then Exit Sub

            Dim swMyDocAddinId As String = ProfileEditor.c_obveVikClassName
            Dim cwInterop As SolbeLia.ObveVik.SolidWorksAddin.IObveVikAddIn

            ' Looks the add-in up by its CLSID. A failing cast to IObveVikAddIn is caught
            ' like any other error.
            cwInterop = swApp.GetAddInObject(swMyDocAddinId)
            Editor.ObveVikAddIn = cwInterop

        Catch ex As Exception
            Trace.WriteLine("Failed to get ObveVik Add-In")
        End Try
    End Sub

    ''' <summary>
    ''' Attempts to get a list of valid variable names from the SOLIDWORKS add-in.
    ''' </summary>
    Public Sub GetCustomPropertyNames()
        ' Any failure leaves both lists as they were. A failure fetching property names also
        ' skips the material database paths.
        Try
            'Get an running instance of SolidWorks and retrieve
            'the add-in object
            Dim swApp As SldWorks


            swApp = Marshal.GetActiveObject("SldWorks.Application")
            If swApp Is Nothing Then Exit Sub
            Dim nameService = New SolidWorks.Services.ParameterNameService(swApp)


            Editor.CustomPropertyNames = nameService.GetValidParameterNames("CustomProperties")

            Dim pathService As SolidWorks.Services.MaterialDatabaseService = New SolidWorks.Services.MaterialDatabaseService(swApp)
            Editor.MaterialDatabasePaths = pathService.GetMaterialDatabasePaths

        Catch ex As Exception
            Trace.WriteLine("Failed to get ObveVik Add-In")
        End Try

    End Sub

End Class
