Imports System.Collections.Generic
Imports System.Runtime.InteropServices
Imports System.Runtime.InteropServices.ComTypes
Imports CW2007Export
Imports Xunit

''' <summary>
''' Job 2 (SolbeLia.VBScriptExport.exe script): the window and the COM activation of cExport don't run under
''' Mono; what does is the interop's event provider, which carries the export server's ReportStatus to the
''' handler the window joins to it.
''' </summary>
Public Class ExportEventsTests

    ''' <summary>Plays the export server's side of the connection point the provider advises on.</summary>
    Private Class ExportServer
        Implements IConnectionPointContainer, IConnectionPoint

        Public ReadOnly Sinks As New Dictionary(Of Integer, Object)
        Private _nextCookie As Integer = 1

        Public Sub FindConnectionPoint(ByRef riid As Guid, ByRef ppCP As IConnectionPoint) Implements IConnectionPointContainer.FindConnectionPoint
            If riid <> GetType(__cExport).GUID Then Throw New COMException("No connection point", &H80040200)
            ppCP = Me
        End Sub

        Public Sub Advise(pUnkSink As Object, ByRef pdwCookie As Integer) Implements IConnectionPoint.Advise
            pdwCookie = _nextCookie
            _nextCookie += 1
            Sinks.Add(pdwCookie, pUnkSink)
        End Sub

        Public Sub Unadvise(dwCookie As Integer) Implements IConnectionPoint.Unadvise
            Sinks.Remove(dwCookie)
        End Sub

        Public Sub Report(status As String)
            For Each sink In New List(Of Object)(Sinks.Values)
                DirectCast(sink, __cExport).ReportStatus(status)
            Next
        End Sub

        Public Sub EnumConnectionPoints(ByRef ppEnum As IEnumConnectionPoints) Implements IConnectionPointContainer.EnumConnectionPoints
            Throw New NotSupportedException()
        End Sub
        Public Sub GetConnectionInterface(ByRef pIID As Guid) Implements IConnectionPoint.GetConnectionInterface
            pIID = GetType(__cExport).GUID
        End Sub
        Public Sub GetConnectionPointContainer(ByRef ppCPC As IConnectionPointContainer) Implements IConnectionPoint.GetConnectionPointContainer
            ppCPC = Me
        End Sub
        Public Sub EnumConnections(ByRef ppEnum As IEnumConnections) Implements IConnectionPoint.EnumConnections
            Throw New NotSupportedException()
        End Sub
    End Class

    Private ReadOnly _received As New List(Of String)

    Private Sub OnReportStatus(ByRef status As String)
        _received.Add(status)
    End Sub

    Private Shared Function EventsOf(server As ExportServer) As __cExport_Event
        Dim providerType = GetType(cExport).Assembly.GetType("CW2007Export.__cExport_EventProvider")
        Return DirectCast(Activator.CreateInstance(providerType, server), __cExport_Event)
    End Function

    <Fact>
    Public Sub ServerStatusReachesTheReportStatusHandler()
        Dim server As New ExportServer()
        Dim export = EventsOf(server)

        AddHandler export.ReportStatus, AddressOf OnReportStatus
        server.Report("Exporting assembly.sldasm")

        Assert.Equal({"Exporting assembly.sldasm"}, _received)
    End Sub

    <Fact>
    Public Sub RemovingAHandlerUnadvisesOnlyItsOwnSink()
        Dim server As New ExportServer()
        Dim export = EventsOf(server)
        Dim other As New List(Of String)

        AddHandler export.ReportStatus, Sub(ByRef status As String) other.Add(status)
        AddHandler export.ReportStatus, AddressOf OnReportStatus
        RemoveHandler export.ReportStatus, AddressOf OnReportStatus
        server.Report("Finished part.sldprt")

        Assert.Empty(_received)
        Assert.Equal({"Finished part.sldprt"}, other)
        Assert.Single(server.Sinks)
    End Sub

End Class
