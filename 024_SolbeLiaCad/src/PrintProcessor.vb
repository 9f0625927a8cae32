''' <summary>
''' Shows a message box for each component it pre-processes, naming the referenced document's file
''' and the value of the Bar setting in the Foo section; it saves and prints nothing itself.
''' </summary>
<ComponentProcessor()> _
Public Class PrintProcessor
    Inherits ComponentProcessor

    Public Sub New()
        MyBase.New(GetType(PrintProcessor))
    End Sub

    Public Sub New(ByVal source As XElement)
        MyBase.New(source)
    End Sub

    Public Overrides Function CreateUserInterface() As System.Windows.UIElement
        Return New PrintProcessorUI()
    End Function

    Protected Overrides Sub PreProcessComponent(ByVal component As Component)
        MyBase.PreProcessComponent(component)

        Dim output As String = String.Format("Printing document {0} with setting value {1}", component.ReferencedDocument.FileName, Me.Settings.Sections("Foo").Settings("Bar").Value)
        ' MsgBox is modal, so processing waits on the user for each component.
        MsgBox(output)

    End Sub

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)

    End Sub

    Protected Overrides Function ShouldPostProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldPreProcessComponent(ByVal component As Component) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' Unlike the export processors, this answers False for child components.
    ''' </summary>
    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Component) As Boolean
        Return False
    End Function
End Class
