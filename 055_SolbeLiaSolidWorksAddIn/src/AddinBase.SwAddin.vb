Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Application
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swpublished
Imports SolbeLia.Library
Imports SolbeLia.Library.Bootstrap
Imports IContextMenuHost = SolbeLia.Interfaces.Application.IContextMenuHost

Partial Public MustInherit Class AddinBase
    Implements IServiceProvider, IContextMenuHost

    ''' <summary>
    ''' The host object again, held WithEvents so that its DestroyNotify reaches
    ''' <see cref="SolidWorks_DestroyNotify"/> while the add-in is connected.
    ''' </summary>
    Private WithEvents _solidWorksEvents As SldWorks

#Region "SwAddin Implementation"
    ''' <summary>
    ''' Called by SolidWorks when it loads the add-in. The host's revision must lie between
    ''' <see cref="GetSolidWorksMinimumSupportedVersion"/> and
    ''' <see cref="GetSolidWorksMaximumSupportedVersion"/>; otherwise the add-in hands the
    ''' <see cref="IncompatibilityException"/> to <see cref="HandleException"/> and returns False
    ''' without creating its application, menus or toolbars.
    ''' </summary>
    Public Overridable Function ConnectToSW(ThisSW As Object, Cookie As Integer) As Boolean Implements SwAddin.ConnectToSW
        Try
            _solidWorks = CType(ThisSW, SldWorks)
            _addinId = Cookie

            VerifySolidWorksVersion()

            ' The host calls the command callbacks by name on this object.
            _solidWorks.SetAddinCallbackInfo2(0, Me, _addinId)
            _solidWorksEvents = _solidWorks

            _bitmapHandler = New BitmapHandler(Me)
            _toolbarIconGenerator = New ToolbarIconGenerator()

            ' The application exists before the services, which subclasses build on it, and the
            ' application's own initialization finds them through GetService.
            _application = CreateApplication()
            InitializeServices()
            _application.InitializeApplication()

            ' The menus and toolbars come from the application's presenter.
            InitializeCommandManager()
            Return True
        Catch ex As Exception
            HandleException(ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Called by SolidWorks when it unloads the add-in: removes the menus, toolbars and context
    ''' menu, terminates the application and the services, and lets go of the host.
    ''' </summary>
    Public Overridable Function DisconnectFromSW() As Boolean Implements SwAddin.DisconnectFromSW
        Try
            TerminateCommandManager()
            DestroyContextMenu()

            If _application IsNot Nothing Then
                OnApplicationTerminating(_application)
                _application.TerminateApplication()
                TerminateServices()
                _application.Dispose()
                _application = Nothing
                OnApplicationTerminated()
            End If

            If _toolbarIconGenerator IsNot Nothing Then
                _toolbarIconGenerator.Dispose()
                _toolbarIconGenerator = Nothing
            End If
            If _bitmapHandler IsNot Nothing Then
                _bitmapHandler.Dispose()
                _bitmapHandler = Nothing
            End If

            _solidWorksEvents = Nothing
            _solidWorks = Nothing
            Return True
        Catch ex As Exception
            HandleException(ex)
            Return False
        End Try
    End Function

    Private Function _solidWorksEvents_DestroyNotify() As Integer Handles _solidWorksEvents.DestroyNotify
        OnClosing(EventArgs.Empty)
        Return SolidWorks_DestroyNotify()
    End Function
#End Region

#Region "SwPEManager Implementation"
    ''' <summary>
    ''' Called by SolidWorks before ConnectToSW to identify a partner add-in: hands the add-in's
    ''' partner entitlement to the host's class factory (SwPEClassFactory).
    ''' </summary>
    Public Sub IdentifyToSW(classFactory As Object) Implements SwPEManager.IdentifyToSW
        Dim result As Integer
        classFactory.SetPartnerKey(GetPartnerEntitlement(), result)
    End Sub
#End Region

    Private Function IApplicationHost_GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        Return GetService(Of T)()
    End Function

End Class
