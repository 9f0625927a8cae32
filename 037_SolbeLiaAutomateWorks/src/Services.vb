Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.SolidWorks.CadSession
Imports SolbeLia.SolidWorks.Common
Imports SldWorks = SolidWorks.Interop.sldworks.SldWorks

Namespace Global.SolbeLia.AutomateWorks

    ''' <summary>
    ''' The CAD services of an AutomateWorks application: the document context service with its file
    ''' system, PDM and CAD session contexts, the material databases, the SolidWorks revisions and the
    ''' watchdog that follows the SolidWorks session.
    ''' </summary>
    <CLSCompliant(False)>
    Public Class Services
        Implements IDisposable

        Public Const MaterialDatabasesPathKey As String = "Material Databases"
        Private Const PathsResourceKey As String = "Paths"

        Private WithEvents _watchDog As SolidWorksWatchDog
        Private WithEvents _application As Application
        Private _revisionResolver As SolidWorksRevisionResolver
        Private _solidWorks As SldWorks
        Private _disabledAddins As IEnumerable(Of String)

        Private _documentContextService As SolbeLia.SolidWorks.CadSession.DocumentContextService
        Private _materialDatabaseService As SolidWorksMaterialDatabaseService
        Private _materialDatabasePathProvider As SolidWorksMaterialDatabasePathService
        Private _cadSessionContext As SolbeLia.SolidWorks.CadSession.DocumentContext
        Private _fileSystemContext As SolbeLia.SolidWorks.FileSystem.DocumentContext
        Private _pdmContext As SolbeLia.SolidWorks.PdmEnterprise.DocumentContext

        Public Sub New(solidWorks As SldWorks, application As Application)
            _solidWorks = solidWorks
            _application = application
            InitializeServices()
        End Sub

        Public Sub New(application As Application)
            _application = application
            InitializeServices()
        End Sub

        Private Sub _application_SettingsChanged(sender As Object, e As EventArgs) Handles _application.SettingsChanged
            UpdateWatchdogRevision()
        End Sub

        ''' <summary>
        ''' The watchdog follows the SolidWorks whose ProgId the settings name, when it is installed.
        ''' </summary>
        Private Sub UpdateWatchdogRevision()
            Dim settings = TryCast(_application.Settings, RegistrySettings)
            If settings Is Nothing Then
                settings = New RegistrySettings With {.RegistryKeyName = "Software\GarneRia Software\AutomateWorks 6"}
                settings.ReadFromRegistry()
            End If

            Dim rev = _revisionResolver.AvailableRevisions.FirstOrDefault(Function(r) String.Compare(r.ProgId, settings.SolidWorksProgIdToUse, False) = 0)
            If rev IsNot Nothing Then _watchDog.RevisionToUse = rev
        End Sub

        Private Sub InitializeServices()
            _documentContextService = New SolbeLia.SolidWorks.CadSession.DocumentContextService(AddressOf RequestCreateContext, AddressOf RequestDestroyContext)

            If _solidWorks IsNot Nothing Then _materialDatabasePathProvider = New SolidWorksMaterialDatabasePathService(_solidWorks)
            _materialDatabaseService = New SolidWorksMaterialDatabaseService(_materialDatabasePathProvider)

            Dim licenseStr = GetDocMgrLicenseKey()
            _fileSystemContext = New SolbeLia.SolidWorks.FileSystem.DocumentContext(_documentContextService, licenseStr)
            _documentContextService.AddContext(_fileSystemContext)

            _pdmContext = New SolbeLia.SolidWorks.PdmEnterprise.DocumentContext(_documentContextService)
            _documentContextService.AddContext(_pdmContext)

            _revisionResolver = New SolidWorksRevisionResolver(SolidWorksRevision.ByYear(2004), 0)

            _watchDog = New SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision)
            UpdateWatchdogRevision()
            ' The worker keeps the add-ins that load with SolidWorks off while it runs (its DisableAddins setting).
            Dim workerSettings = TryCast(If(_application.Settings, _application.CreateSettings()), WorkerSettings)
            If workerSettings IsNot Nothing AndAlso workerSettings.DisableAddins Then _disabledAddins = _watchDog.DisableAddins()

            If _solidWorks Is Nothing Then
                If Not _watchDog.TryConnectToSolidWorks(False) AndAlso _application.Host.HostType <> ApplicationHostType.Standalone Then
                    _watchDog.Start()
                End If
            Else
                _cadSessionContext = New SolbeLia.SolidWorks.CadSession.DocumentContext(_solidWorks, _documentContextService)
                _documentContextService.AddContext(_cadSessionContext)
            End If
        End Sub

        Private Function GetDocMgrLicenseKey() As String
            Return "<SOLIDWORKS_DOCUMENT_MANAGER_LICENSE_KEY>"
        End Function

        Private Sub DisposeResources()
            Trace.WriteLine("Disposing resources...", Me.GetType().Name)
            Trace.Indent()

            _application = Nothing

            Try
                _documentContextService.Dispose()
                _documentContextService = Nothing

                _materialDatabaseService = Nothing

                If _watchDog IsNot Nothing Then
                    If _disabledAddins IsNot Nothing Then _watchDog.EnableAddins(_disabledAddins)
                    _watchDog.Dispose()
                    _watchDog = Nothing
                End If

                _solidWorks = Nothing
            Catch ex As Exception
                Trace.TraceError("Error occured while disposing user interface resources.", Me.GetType().Name)
                Trace.TraceError(ex.ToString(), Me.GetType().Name)
            Finally
                Trace.Unindent()
            End Try
            Trace.WriteLine("Resources disposed successfully", Me.GetType().Name)
        End Sub

        ''' <summary>
        ''' Called back by the document context service; only the CAD session context can be destroyed.
        ''' </summary>
        Private Function RequestDestroyContext(contextType As DocumentContextType) As Boolean
            Select Case contextType
                Case DocumentContextType.CADSession
                    _documentContextService.RemoveContext(_cadSessionContext)
                    _cadSessionContext.Dispose()
                    _solidWorks.ExitApp()
                    _solidWorks = Nothing
                    If _watchDog IsNot Nothing Then _watchDog.Start()
                    Return True
                Case Else
                    Return False
            End Select
        End Function

        ''' <summary>
        ''' Called back by the document context service; True only when a new SolidWorks starts.
        ''' </summary>
        Private Function RequestCreateContext(contextType As DocumentContextType) As Boolean
            Dim result As Boolean = False
            Select Case contextType
                Case DocumentContextType.CADSession
                    If _watchDog Is Nothing Then _watchDog = New SolidWorksWatchDog(6000, _revisionResolver.DefaultRevision)
                    If Not _watchDog.IsCadSessionAvailable Then
                        result = _watchDog.TryStartSolidWorks()
                    End If
            End Select
            Return result
        End Function

        ''' <summary>
        ''' Keeps the CAD session context in step with the watched process.
        ''' </summary>
        Private Sub _watchDog_SolidWorksChanged(sender As Object, e As EventArgs) Handles _watchDog.SolidWorksChanged
            If _watchDog.SolidWorks Is Nothing Then
                If _solidWorks IsNot Nothing Then
                    Trace.WriteLine("Removing Cad Session Context from DocumentContextService", Me.GetType().Name)
                    If _cadSessionContext IsNot Nothing Then
                        _documentContextService.RemoveContext(_cadSessionContext)
                        _cadSessionContext.Dispose()
                        _cadSessionContext = Nothing
                    End If
                    _solidWorks = Nothing
                End If
            ElseIf _solidWorks Is Nothing Then
                Trace.WriteLine("Creating new Cad Session Context into DocumentContextService", Me.GetType().Name)
                _solidWorks = _watchDog.SolidWorks
                _materialDatabasePathProvider = New SolidWorksMaterialDatabasePathService(_solidWorks)
                _materialDatabaseService = New SolidWorksMaterialDatabaseService(_materialDatabasePathProvider)
                _cadSessionContext = New SolbeLia.SolidWorks.CadSession.DocumentContext(_solidWorks, _documentContextService)
                _documentContextService.AddContext(_cadSessionContext)
            End If
        End Sub

        ''' <summary>
        ''' The first initialized service that can be assigned to the given service type, or Nothing.
        ''' </summary>
        Public Function GetService(Of T As Class)() As T
            For Each svc As Object In New Object() {_watchDog, _documentContextService, _materialDatabaseService, _revisionResolver}
                If svc IsNot Nothing AndAlso GetType(T).IsAssignableFrom(svc.GetType()) Then Return DirectCast(svc, T)
            Next
            Return Nothing
        End Function

#Region "IDisposable"
        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(disposing As Boolean)
            If Not disposedValue Then
                If disposing Then
                    DisposeResources()
                    _solidWorks = Nothing
                    _application = Nothing
                End If
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

    End Class

End Namespace
