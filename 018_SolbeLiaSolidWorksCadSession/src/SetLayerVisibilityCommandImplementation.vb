Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    ''' <summary>
    ''' Passes the command and document context to the base class. No other members are defined
    ''' here.
    ''' </summary>
    Public Class SetLayerVisibilityCommandImplementation
        Inherits ModelingCommandImplementation(Of Interfaces.Cad.SetLayerVisibilityCommand)

        Friend Sub New(info As Interfaces.Cad.SetLayerVisibilityCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

    End Class

End Namespace
