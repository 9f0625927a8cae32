' Stands in for Microsoft.Office.Tools.AddInBase (Microsoft.Office.Tools.Common.v4.0.Utilities), the base class of a
' VSTO add-in's ThisAddIn. The host (the VSTO runtime) drives it through the Host* members in the order Office loads
' an add-in: initialize, create the ribbons, finish initialization (Startup), and at the end shut down (Shutdown).
' Host items come from the service provider the host passed in.
Imports Microsoft.Office.Tools.Ribbon

Namespace Microsoft.Office.Tools

    Public MustInherit Class AddInBase

        Private ReadOnly _factory As Factory
        Private ReadOnly _serviceProvider As IServiceProvider

        Protected Sub New(factory As Factory, serviceProvider As IServiceProvider, primaryCookie As String, identifier As String)
            _factory = factory
            _serviceProvider = serviceProvider
        End Sub

        Public Event Startup As EventHandler
        Public Event Shutdown As EventHandler

        Protected Overridable Sub Initialize()
        End Sub

        Protected Overridable Sub FinishInitialization()
        End Sub

        Protected Overridable Sub OnStartup()
            RaiseEvent Startup(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Sub OnShutdown()
            RaiseEvent Shutdown(Me, EventArgs.Empty)
        End Sub

        Protected Overridable Function CreateRibbonObjects() As IRibbonExtension()
            Return New IRibbonExtension() {}
        End Function

        Protected Function GetHostItem(Of T)(type As Type, primaryCookie As String) As T
            Return CType(_serviceProvider.GetService(type), T)
        End Function

        Public Sub HostInitialize()
            Initialize()
        End Sub

        Public Function HostCreateRibbonObjects() As IRibbonExtension()
            Return CreateRibbonObjects()
        End Function

        Public Sub HostFinishInitialization()
            FinishInitialization()
        End Sub

        Public Sub HostShutdown()
            OnShutdown()
        End Sub

    End Class

End Namespace
