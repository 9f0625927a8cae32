' Declares an XmlProcessorException and an export processor that logs each component's title when
' it is pre-processed and again when it is post-processed, showing a part icon in the UI. It
' writes no XML itself, and every Should* override returns True.
Imports SolbeLia.Interfaces
Imports SolbeLia.Wpf.Icons
Imports SolbeLia.EnterpriseLibrary

''' <summary>
''' Carries either no message or a plain message; no inner-exception constructor is defined.
''' </summary>
Public Class XmlProcessorException
    Inherits Exception

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByVal message As String)
        MyBase.New(message)

    End Sub
End Class

<ComponentProcessor(True)>
Public Class XmlExportProcessor
    Inherits ExportProcessorBase

#Region "Constructors"
    Public Sub New()
        MyBase.New(GetType(XmlExportProcessor))
    End Sub

    Public Sub New(source As XElement)
        MyBase.New(source)
    End Sub
#End Region


    ''' <summary>
    ''' Gets the icon that is used to represent the ComponentProcessor in the UI
    ''' </summary>
    Public Overrides Function CreateIcon() As System.Windows.UIElement
        Return New PartIcon()
    End Function


    Protected Overrides Function ShouldPreProcessComponent(component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldPostProcessComponent(component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Function ShouldProcessChildComponents(component As Component) As Boolean
        Return True
    End Function

    Protected Overrides Sub PreProcessComponent(component As Component)
        MyBase.PreProcessComponent(component)
        ' The Title is formatted into the verbose log, so a component's name appears once here and
        ' once in PostProcessComponent.
        Logging.LogVerbose(String.Format("Pre-processing component {0}", component.Title))

    End Sub

    Protected Overrides Sub PostProcessComponent(component As Component)
        MyBase.PostProcessComponent(component)
        Logging.LogVerbose(String.Format("Post-processing component {0}", component.Title))
    End Sub

End Class
