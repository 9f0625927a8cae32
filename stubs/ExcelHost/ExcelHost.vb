' Runner for the AutomateWorks Excel add-in (006): plays Excel's part and no more. It starts the stand-in Excel
' (Microsoft.Office.Interop.Excel) as a user does, loads the add-in's ThisAddIn by the name its manifest gives, in the
' order the VSTO runtime does (initialize, create the ribbons, Startup, show the ribbons), and passes a user's click on
' to a ribbon button. In Excel the objects the add-in gets are COM objects that Marshal.ReleaseComObject counts down;
' the stand-in's are not, so the host lets ReleaseComObject release them too.
Imports System.Reflection
Imports System.Runtime.InteropServices
Imports HarmonyLib
Imports Microsoft.Office.Tools
Imports Microsoft.Office.Tools.Excel
Imports Microsoft.Office.Tools.Ribbon
Imports Excel = Microsoft.Office.Interop.Excel

Public Class ExcelHost
    Implements IServiceProvider

    Private Shared _releasePatched As Boolean
    Private ReadOnly _excel As Excel.Application
    Private ReadOnly _addIn As AddInBase
    Private ReadOnly _ribbons As RibbonBase()

    Private Sub New()
        AllowReleaseOfStandIns()
        _excel = New Excel.Application() With {.Visible = True, .UserControl = True}
        Dim addInType = Type.GetType("ExcelAddin.ThisAddIn, ExcelAddin", True)
        _addIn = DirectCast(Activator.CreateInstance(addInType, New ApplicationFactory(), Me), AddInBase)
        _addIn.HostInitialize()
        _ribbons = _addIn.HostCreateRibbonObjects().Cast(Of RibbonBase)().ToArray()
        _addIn.HostFinishInitialization()
        For Each addInRibbon In _ribbons
            addInRibbon.RaiseLoad()
        Next
    End Sub

    ''' <summary>An add-in loads once in a process (its Globals take one ThisAddIn).</summary>
    Public Shared Function Start() As ExcelHost
        Return New ExcelHost()
    End Function

    Public ReadOnly Property Excel As Excel.Application
        Get
            Return _excel
        End Get
    End Property

    Public Function Button(name As String) As RibbonButton
        Return (From addInRibbon In _ribbons, ribbonTab In addInRibbon.Tabs, g In ribbonTab.Groups, b In g.Items.OfType(Of RibbonButton)()
                Where b.Name = name Select b).First()
    End Function

    Public Sub Click(buttonName As String)
        Button(buttonName).PerformClick()
    End Sub

    Public Sub Shutdown()
        For Each addInRibbon In _ribbons
            addInRibbon.RaiseClose()
        Next
        _addIn.HostShutdown()
        _excel.Quit()
    End Sub

    Public Function GetService(serviceType As Type) As Object Implements IServiceProvider.GetService
        If serviceType Is GetType(Excel.Application) Then Return _excel
        Return Nothing
    End Function

    Private Shared Sub AllowReleaseOfStandIns()
        If _releasePatched Then Return
        Dim release = GetType(Marshal).GetMethod("ReleaseComObject", {GetType(Object)})
        Dim prefix = GetType(ExcelHost).GetMethod(NameOf(ReleaseStandIn), BindingFlags.NonPublic Or BindingFlags.Static)
        Dim harmony As New Harmony("ExcelHost")
        harmony.Patch(release, prefix:=New HarmonyMethod(prefix))
        _releasePatched = True
    End Sub

    Private Shared Function ReleaseStandIn(o As Object, ByRef __result As Integer) As Boolean
        If o IsNot Nothing AndAlso o.GetType().Assembly Is GetType(Excel.Application).Assembly Then
            __result = 0
            Return False
        End If
        Return True
    End Function

End Class
