' Runs a rebuild command against the active model. It does a forced rebuild of every feature when
' the command asks for one, otherwise it rebuilds only what changed, and then it clears the
' selection.
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Interfaces.Application
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public Class RebuildCommandImplementation
        Inherits ModelingCommandImplementation(Of Interfaces.Cad.RebuildCommand)

        Friend Sub New(info As Interfaces.Cad.RebuildCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        Public Overrides Sub Execute(token As Threading.CancellationToken)
            Dim activeModel = GetActiveModel()
            ' A null active model means no document is open to rebuild.
            If activeModel Is Nothing Then
                Throw New NoActiveDocumentException
            End If

            If Command.DoForceRebuild Then
                activeModel.ForceRebuild3(False)
            Else
                activeModel.EditRebuild3()
            End If

            activeModel.ClearSelection()
        End Sub

    End Class
End Namespace
