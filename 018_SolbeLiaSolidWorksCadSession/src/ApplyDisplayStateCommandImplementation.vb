' Applies a named display state to the active configuration of whichever document is active. The
' state name is passed through unchanged, and the result of the apply call is not checked.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession

Public Class ApplyDisplayStateCommandImplementation
    Inherits ModelingCommandImplementation(Of ApplyDisplayStateCommand)

    Friend Sub New(info As ApplyDisplayStateCommand, context As DocumentContext)

        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)

        Dim activeModel = CType(GetActiveModel(), IModelDoc2)
        If activeModel Is Nothing Then
            Throw New NoActiveDocumentException()
        End If
        ' Only the active configuration receives the display state.
        Dim activeConfiguration = CType(activeModel.GetActiveConfiguration(), Global.SolidWorks.Interop.sldworks.IConfiguration)
        activeConfiguration.ApplyDisplayState(Command.StateName)

    End Sub
End Class
End Namespace
