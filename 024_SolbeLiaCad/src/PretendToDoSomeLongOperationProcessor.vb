' Demo processor that visits every component in the tree. It sleeps for the configured delay both
' before and after a component's children are visited. The delay is read from the Delay setting in
' the General section, which InitializeDefaultSettings seeds with 1000. With that value, a root
' with two children takes about six seconds: three components, two one-second sleeps each. CanRun
' is overridden to return true unconditionally.
Imports System.Xml.Linq
Imports System.Threading
Imports System.Windows

<ComponentProcessorAttribute()>
Public Class PretendToDoSomeLongOperationProcessor
    Inherits ComponentProcessor

    Public Sub New()
        MyBase.New(GetType(PretendToDoSomeLongOperationProcessor))
    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
        ' Description writes to the source element's attribute, so the text becomes part of this
        ' processor's definition.
        Me.Description = "Pretend to do some long operation"
    End Sub

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)

        Dim delay As Integer = Me.Settings.Sections.Item("General").Settings.Item("Delay").GetValue(Of Integer)(1000)
        Thread.Sleep(delay)
    End Sub

    Protected Overrides Sub PreProcessComponent(ByVal component As Component)
        MyBase.PreProcessComponent(component)

        Dim delay As Integer = Me.Settings.Sections.Item("General").Settings.Item("Delay").GetValue(Of Integer)(1000)
        Thread.Sleep(delay)
    End Sub

    Protected Overrides Function ShouldPostProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldPreProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Sub InitializeDefaultSettings()
        ' The base constructor calls this only when the source has no SettingResource element; it
        ' seeds Delay with 1000.
        Me.Settings.Sections.Item("General").Settings.Item("Delay").Value = CStr(1000)
    End Sub

    Public Overrides Function CanRun() As Boolean
        Return True
    End Function

    Public Overrides Function CreateUserInterface() As UIElement
        Return New PretenderUi()
    End Function

End Class
