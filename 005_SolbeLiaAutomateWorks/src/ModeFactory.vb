Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

''' <summary>
''' Offers the modes declared in the application's own assembly and the licence activation mode.
''' </summary>
Public Class CallingAssemblyModeFactory
    Inherits SolbeLia.Library.Application.CallingAssemblyModeFactory

    Public Sub New(application As IApplication)
        MyBase.New(application)
    End Sub

    Public Overrides Sub Initialize(filter As String)
        MyBase.Initialize(filter)
        AddMode(GetType(ActivationMode))
    End Sub

End Class
