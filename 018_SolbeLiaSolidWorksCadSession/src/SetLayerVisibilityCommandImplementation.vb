' Sets whether one named layer is shown, either in an open document picked by name or in the
' active document.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks

Namespace SolbeLia.SolidWorks.CadSession
    Public Class SetLayerVisibilityCommandImplementation
        Inherits ModelingCommandImplementation(Of Interfaces.Cad.SetLayerVisibilityCommand)

        Friend Sub New(info As Interfaces.Cad.SetLayerVisibilityCommand, context As DocumentContext)
            MyBase.New(info, context)
        End Sub

        ''' <summary>
        ''' Shows or hides the layer in the document the command names, or in the active document when it
        ''' names none.
        ''' </summary>
        Public Overrides Sub Execute(token As System.Threading.CancellationToken)
            Dim document As ModelDoc2
            If String.IsNullOrEmpty(Command.EffectiveSelectionName) Then
                document = GetActiveModel()
            Else
                ' GetOpenDocument only finds documents that are already open, so an unknown name
                ' yields Nothing and is reported as no active document.
                document = CType(Context.SolidWorks.GetOpenDocument(Command.EffectiveSelectionName), ModelDoc2)
            End If
            If document Is Nothing Then
                Throw New NoActiveDocumentException()
            End If

            Dim layerManager As LayerMgr = CType(document.GetLayerManager(), LayerMgr)
            ' A document with no layer manager is handled like a missing layer, so both cases
            ' raise the same selection failure.
            Dim layer As Layer = If(layerManager Is Nothing, Nothing, CType(layerManager.GetLayer(Command.LayerName), Layer))
            If layer Is Nothing Then
                Throw New SelectionFailedException("Failed to set layer visibility: layer not found: " & Command.LayerName, Command.LayerName)
            End If
            ' Visibility is applied straight from the command; no rebuild or redraw is requested
            ' here.
            layer.Visible = Command.Visibility
        End Sub

    End Class

End Namespace
