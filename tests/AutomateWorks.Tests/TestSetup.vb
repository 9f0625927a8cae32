Imports System.IO
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports HarmonyLib
Imports Microsoft.Win32
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports Xunit
Imports Excel = Microsoft.Office.Interop.Excel

' The tests share the current user's registry, the usage recorder and the Excel stand-in: one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Plays the parts of Windows and of the CAD host that the AutomateWorks code leans on: the table of
''' running objects (an Excel stand-in, when a test has started one, is the running Excel) and
''' Marshal.ReleaseComObject, which releases stand-ins as it releases COM objects. The usage recorder
''' writes to a folder of its own and sends to 127.0.0.1.
''' </summary>
Friend Module TestSetup

    Public Const ProductKeyName As String = "Software\GarneRia Software\AutomateWorks 6"

    Private _patched As Boolean
    Private _usageFolder As String

    ''' <summary>The Excel the session offers to GetActiveObject, or Nothing when none runs.</summary>
    Public Property RunningExcel As Excel.Application

    Public ReadOnly Property UsageFolder As String
        Get
            Return _usageFolder
        End Get
    End Property

    Public Sub Initialize()
        If _patched Then Return
        Dim harmony As New Harmony("AutomateWorks.Tests")
        harmony.Patch(GetType(Marshal).GetMethod("ReleaseComObject", {GetType(Object)}), prefix:=New HarmonyMethod(GetType(TestSetup).GetMethod(NameOf(ReleaseStandIn), BindingFlags.NonPublic Or BindingFlags.Static)))
        harmony.Patch(GetType(Marshal).GetMethod("GetActiveObject", {GetType(String)}), prefix:=New HarmonyMethod(GetType(TestSetup).GetMethod(NameOf(GetRunningObject), BindingFlags.NonPublic Or BindingFlags.Static)))
        _usageFolder = Path.Combine(Path.GetTempPath(), "aw-usage-" & Guid.NewGuid().ToString("N"))
        Using key = Registry.CurrentUser.CreateSubKey(ProductKeyName & "\UsageRecorder")
            key.SetValue("LogPath", _usageFolder)
            key.SetValue("UsageServerUri", "http://127.0.0.1:9/")
        End Using
        _patched = True
    End Sub

    Private Function ReleaseStandIn(o As Object, ByRef __result As Integer) As Boolean
        If o IsNot Nothing AndAlso o.GetType().Assembly Is GetType(Excel.Application).Assembly Then
            __result = 0
            Return False
        End If
        Return True
    End Function

    Private Function GetRunningObject(progID As String, ByRef __result As Object) As Boolean
        If progID = "Excel.Application" AndAlso RunningExcel IsNot Nothing Then
            __result = RunningExcel
            Return False
        End If
        Throw New COMException("Operation unavailable", -2147221021)
    End Function

    ''' <summary>
    ''' Writes a configurator workbook: a command sheet "SolidWorks" with the header row and the
    ''' given rows (command, object, value).
    ''' </summary>
    Public Function WriteConfigurator(fileName As String, ParamArray rows As String()()) As String
        Dim excel As New Excel.Application()
        Dim workbook = excel.Workbooks.Add()
        Dim sheet = DirectCast(workbook.Worksheets(1), Excel.Worksheet)
        sheet.Name = "SolidWorks"
        Dim headers = {"Command", "Object", "Value", "Status", "Comment", "Skip"}
        For column = 0 To headers.Length - 1
            sheet.Range(ChrW(AscW("A"c) + column) & "1").Value = headers(column)
        Next
        For row = 0 To rows.Length - 1
            For column = 0 To rows(row).Length - 1
                sheet.Range(ChrW(AscW("A"c) + column) & (row + 2).ToString()).Value = rows(row)(column)
            Next
        Next
        workbook.SaveAs(fileName)
        workbook.Close(False)
        Return fileName
    End Function

    ''' <summary>A folder of its own under the temp folder.</summary>
    Public Function NewFolder() As String
        Dim folder = Path.Combine(Path.GetTempPath(), "aw-tests-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

End Module

''' <summary>
''' The host of an AutomateWorks application: it hands out the modes of the application's factory and
''' the licence manager, and keeps the feeds the application passes on.
''' </summary>
Friend Class TestHost
    Implements IApplicationHost

    Private ReadOnly _hostType As ApplicationHostType

    Public Sub New(hostType As ApplicationHostType)
        _hostType = hostType
    End Sub

    Public Property ModeFactory As IApplicationModeFactory
    Public Property LicenseManager As ILicenseManager
    Public ReadOnly Property Feeds As New List(Of IFeed)

    Public ReadOnly Property HostType As ApplicationHostType Implements IApplicationHost.HostType
        Get
            Return _hostType
        End Get
    End Property

    Public ReadOnly Property HWnd As Integer Implements IApplicationHost.HWnd

    Public Event Closing As EventHandler Implements IApplicationHost.Closing

    Public Sub InitializeServices() Implements IApplicationHost.InitializeServices
    End Sub

    Public Sub TerminateServices() Implements IApplicationHost.TerminateServices
    End Sub

    Public Sub Close() Implements IApplicationHost.Close
    End Sub

    Public Function GetService(Of T As Class)() As T Implements IApplicationHost.GetService
        For Each service As Object In New Object() {Me, ModeFactory, LicenseManager}
            If TypeOf service Is T Then Return DirectCast(service, T)
        Next
        Return Nothing
    End Function

    Public Function CanActivateMode(descriptor As IApplicationModeDescriptor) As Boolean Implements IApplicationHost.CanActivateMode
        Return True
    End Function

    Public Function SetIdleCallback(callback As Action) As IDisposable Implements IApplicationHost.SetIdleCallback
        Return New IO.MemoryStream()
    End Function

    Public Sub OnNext(value As IFeed) Implements IObserver(Of IFeed).OnNext
        SyncLock Feeds
            Feeds.Add(value)
        End SyncLock
    End Sub

    Public Sub OnError([error] As Exception) Implements IObserver(Of IFeed).OnError
    End Sub

    Public Sub OnCompleted() Implements IObserver(Of IFeed).OnCompleted
    End Sub

    ''' <summary>
    ''' Starts an AutomateWorks application in this host, with the modes of its own assembly, in a
    ''' usage session as the add-in does.
    ''' </summary>
    Public Shared Function Start(Of TApplication As SolbeLia.AutomateWorks.Application)(hostType As ApplicationHostType, Optional licenseManager As ILicenseManager = Nothing) As TApplication
        TestSetup.Initialize()
        AutomateWorksApplication.InitializeUsageProxy("AutomateWorks.Tests", New Version(6, 0), hostType.ToString(), String.Empty)
        Dim host As New TestHost(hostType) With {.LicenseManager = licenseManager}
        Dim application = DirectCast(Activator.CreateInstance(GetType(TApplication), host), TApplication)
        host.ModeFactory = New CallingAssemblyModeFactory(application)
        host.ModeFactory.Initialize(hostType.ToString())
        application.InitializeApplication()
        Return application
    End Function

End Class
