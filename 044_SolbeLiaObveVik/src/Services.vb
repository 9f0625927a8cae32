Imports System.Runtime.CompilerServices
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.SolidWorks.CadSession
Imports SolbeLia.SolidWorks.PdmEnterprise
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.ObveVik

    Public Class ServiceOptions

        Public Sub New()
            ' Both sources are off by default; a client must opt in explicitly.
            UseCadSession = False
            UseFileSystem = False
        End Sub

        Public Property UseCadSession As Boolean

        Public Property UseFileSystem As Boolean

    End Class

    ''' <summary>
    ''' The services the ObveVik add-in and the standalone programs give the application: the
    ''' document contexts (file system, and the CAD session while SOLIDWORKS runs), the material
    ''' databases and the vaults.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class Services
        Implements IDisposable

        Public Const MaterialDatabasesPathKey As String = "Material Databases"
        Private Const PathsResourceKey As String = "Paths"

        Private _options As ServiceOptions
        Private _solidWorks As SldWorks
        Private _documentContextService As DocumentContextService
        Private _revisionResolver As Global.SolbeLia.SolidWorks.Common.SolidWorksRevisionResolver
        Private _materialDatabaseService As SolidWorksMaterialDatabaseService
        Private _materialDatabasePathProvider As SolidWorksMaterialDatabasePathService
        Private _cadSessionContext As Global.SolbeLia.SolidWorks.CadSession.DocumentContext
        Private _fileSystemContext As Global.SolbeLia.SolidWorks.FileSystem.DocumentContext
        Private _vaultService As VaultService
        Private _disposedValue As Boolean
        Private __watchDog As SolidWorksWatchDog
        Private __application As Application

        Public Sub New(solidWorks As SldWorks, application As Application)
            _solidWorks = solidWorks
            _application = application
            InitializeServices()
        End Sub

        Public Sub New(application As Application, options As ServiceOptions)
            _application = application
            _options = options
            InitializeServices()
        End Sub

        Private Property _watchDog As SolidWorksWatchDog
            Get
                Return __watchDog
            End Get
            ' Synchronized, so swapping the watchdog and moving the event subscription happen as
            ' one step.
            <MethodImpl(MethodImplOptions.Synchronized)>
            Set(value As SolidWorksWatchDog)
                If __watchDog IsNot Nothing Then
                    RemoveHandler __watchDog.SolidWorksChanged, AddressOf _watchDog_SolidWorksChanged
                End If
                __watchDog = value
                If __watchDog IsNot Nothing Then
                    AddHandler __watchDog.SolidWorksChanged, AddressOf _watchDog_SolidWorksChanged
                End If
            End Set
        End Property

        Private Property _application As Application
            Get
                Return __application
            End Get
            <MethodImpl(MethodImplOptions.Synchronized)>
            Set(value As Application)
                __application = value
            End Set
        End Property

        Private Sub InitializeServices()
            _documentContextService = New DocumentContextService(AddressOf RequestCreateContext, AddressOf RequestDestroyContext)
            _vaultService = New VaultService()

            Dim license As String = GetDocMgrLicenseKey()
            ' The file-system context is always registered, whether or not a CAD session follows,
            ' so documents can be reached without SOLIDWORKS.
            _fileSystemContext = New Global.SolbeLia.SolidWorks.FileSystem.DocumentContext(_documentContextService, license)
            _documentContextService.AddContext(_fileSystemContext)

            _revisionResolver = New Global.SolbeLia.SolidWorks.Common.SolidWorksRevisionResolver(Global.SolbeLia.SolidWorks.Common.SolidWorksRevision.ByYear(2004),
                                                                                               Global.SolbeLia.SolidWorks.Common.SolidWorksRevision.ByYear(2100))
            ' The watchdog targets the default revision of the range the resolver was built with,
            ' which runs from 2004 to 2100 by year.
            _watchDog = New SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision)

            ' An add-in given no SldWorks instance tries to attach to a running one before
            ' deciding which path to take.
            If _application.Host.HostType = ApplicationHostType.AddIn AndAlso _solidWorks Is Nothing AndAlso _watchDog.TryConnectToSolidWorks() Then
                _solidWorks = _watchDog.SolidWorks
            End If

            ' With no options, as with the constructor that takes SldWorks, the CAD session is
            ' used by default.
            Dim useCadSession As Boolean = True
            If _options IsNot Nothing Then
                useCadSession = _options.UseCadSession
            End If

            If _solidWorks Is Nothing Then
                ' Hosts other than the native client only start the watchdog here. The CAD session
                ' context is then attached later, when SolidWorksChanged reports a running
                ' instance.
                If _application.Host.HostType <> ApplicationHostType.NativeClient Then
                    _watchDog.Start()
                    Return
                ElseIf Not useCadSession Then
                    _application.SubmitVerbose(Me, "Omit cad session and use only file system context.")
                    Return
                End If
                _application.SubmitVerbose(Me, "Connecting to SolidWorks...")

                ' On the native client path a successful connection raises SolidWorksChanged, whose
                ' handler adds the CAD session context and the material path provider.
                If _watchDog.TryConnectToSolidWorks() Then
                    _application.SubmitVerbose(Me, "Successfully connected to SolidWorks.")
                    _solidWorks = _watchDog.SolidWorks
                    Return
                Else
                    _application.SubmitVerbose(Me, "Failed to connect to SolidWorks.")
                    Return
                End If
            End If

            ' This point is reached only when a SldWorks instance was passed in or the add-in
            ' connected at startup.
            AttachCadSession()
        End Sub

        ''' <summary>
        ''' Adds the CAD session context of the SOLIDWORKS instance and the material databases it
        ''' knows (their path provider first, then the service that reads through it).
        ''' </summary>
        Private Sub AttachCadSession()
            _materialDatabasePathProvider = New SolidWorksMaterialDatabasePathService(_solidWorks)
            _materialDatabaseService = New SolidWorksMaterialDatabaseService(_materialDatabasePathProvider)
            _cadSessionContext = New Global.SolbeLia.SolidWorks.CadSession.DocumentContext(_solidWorks, _documentContextService)
            _documentContextService.AddContext(_cadSessionContext)
        End Sub

        Private Function GetDocMgrLicenseKey() As String
            Dim license As String = "YOUR_DOCUMENT_MANAGER_LICENSE_KEY"
            Return license
        End Function

        Private Sub DisposeResources()
            Trace.TraceInformation("Disposing resources...", NameOf(Services))
            Trace.Indent()
            Try
                _documentContextService.Dispose()
                _documentContextService = Nothing
                _materialDatabaseService = Nothing
                _vaultService = Nothing

                If _watchDog IsNot Nothing Then
                    _watchDog.Dispose()
                    ' Assigning Nothing through the property also unsubscribes SolidWorksChanged,
                    ' so a disposed watchdog can no longer call back into this object.
                    _watchDog = Nothing
                End If

                ' Must dispose this object last.
                _solidWorks = Nothing
            Catch ex As Exception
                Trace.TraceError("Error occured while disposing user interface resources.", [GetType]().Name)
                Trace.TraceError(ex.ToString(), [GetType]().Name)
            Finally
                Trace.Unindent()
            End Try

            Trace.TraceInformation("Resources disposed successfully", [GetType]().Name)
        End Sub

        Private Function RequestDestroyContext(contextType As DocumentContextType) As Boolean
            ' Only the cad session can be destroyed.
            If contextType = DocumentContextType.CadSession Then
                ' The context is removed from the service before it is disposed, so the service
                ' never hands out a disposed context.
                _documentContextService.RemoveContext(_cadSessionContext)
                _cadSessionContext.Dispose()

                _solidWorks.ExitApp()
                _solidWorks = Nothing

                ' Immediately start the SolidWorks app.
                If _watchDog IsNot Nothing Then
                    _watchDog.Start()
                End If
                Return True
            End If
            Return False
        End Function

        Private Function RequestCreateContext(contextType As DocumentContextType) As Boolean
            Dim result As Boolean = False
            If contextType = DocumentContextType.CadSession Then
                ' The watchdog may have been cleared by disposal, so it is made again with the
                ' same interval and revision used at startup.
                If _watchDog Is Nothing Then
                    _watchDog = New SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision)
                End If
                ' This returns True only when no instance was attached and a start succeeded. A
                ' request made while SOLIDWORKS is already running returns False.
                If _watchDog.SolidWorks Is Nothing Then
                    If _watchDog.TryStartSolidWorks() Then
                        result = True
                    End If
                End If
            End If

            Return result
        End Function

        Private Sub _watchDog_SolidWorksChanged(sender As Object, e As EventArgs)
            If _watchDog.SolidWorks Is Nothing Then
                ' The SolidWorks instance has been closed unexpectedly (not through a request to
                ' destroy the context), so the CAD session and the SldWorks reference go.
                If _solidWorks IsNot Nothing Then
                    _documentContextService.RemoveContext(_cadSessionContext)
                    _cadSessionContext.Dispose()
                    _cadSessionContext = Nothing
                    _solidWorks = Nothing
                End If
                Return
            End If

            ' Only the first instance is adopted; later change events with an instance already
            ' held leave the context as it is.
            If _solidWorks Is Nothing Then
                _solidWorks = _watchDog.SolidWorks
                AttachCadSession()
            End If
        End Sub

        ''' <summary>
        ''' The first service of the type, in the order watchdog, document contexts, material
        ''' databases, vaults; Nothing when none is.
        ''' </summary>
        Public Function GetService(Of T As Class)() As T
            For Each item As Object In New Object() {_watchDog, _documentContextService, _materialDatabaseService, _vaultService}
                If item IsNot Nothing AndAlso GetType(T).IsAssignableFrom(item.GetType()) Then
                    Return DirectCast(item, T)
                End If
            Next
            Return Nothing
        End Function

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not _disposedValue Then
                If disposing Then
                    DisposeResources()
                    _solidWorks = Nothing
                    _application = Nothing
                End If
            End If
            _disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

    End Class

End Namespace
