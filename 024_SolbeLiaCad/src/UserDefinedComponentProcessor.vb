' Registers a processor whose decisions and processing steps all defer to ComponentProcessor,
' adding no behaviour of its own.
Imports SolbeLia.Interfaces

<ComponentProcessor()>
Public Class UserDefinedComponentProcessor
    Inherits ComponentProcessor

    ''' <summary>
    ''' Only the parameterless constructor exists here, so unlike the other processors it cannot be
    ''' built from an XElement.
    ''' </summary>
    Public Sub New()
        MyBase.New(GetType(UserDefinedComponentProcessor))
    End Sub


    Protected Overrides Function ShouldPreProcessComponent(ByVal component As Cad.Component) As Boolean
        Return MyBase.ShouldPreProcessComponent(component)
    End Function

    Protected Overrides Function ShouldPostProcessComponent(ByVal component As Cad.Component) As Boolean
        Return MyBase.ShouldPostProcessComponent(component)
    End Function

    Protected Overrides Function ShouldProcessChildComponents(ByVal component As Cad.Component) As Boolean
        Return MyBase.ShouldProcessChildComponents(component)
    End Function

    Protected Overrides Sub PreProcessComponent(ByVal component As Component)
        MyBase.PreProcessComponent(component)

    End Sub

    Protected Overrides Sub PostProcessComponent(ByVal component As Component)
        MyBase.PostProcessComponent(component)

    End Sub
End Class
