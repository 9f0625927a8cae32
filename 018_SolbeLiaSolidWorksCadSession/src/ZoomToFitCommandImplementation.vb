' Fits the active model to its window after showing or hiding the FeatureManager as requested,
' then optionally zooms in a given number of steps.
Imports SolidWorks.Interop.sldworks
Imports SolidWorks.Interop.swconst

Namespace SolbeLia.SolidWorks.CadSession
Public Class ZoomToFitCommandImplementation
    Inherits ModelingCommandImplementation(Of Interfaces.Cad.ZoomToFitCommand)

    Friend Sub New(info As Interfaces.Cad.ZoomToFitCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As Threading.CancellationToken)
        Dim solidWorksModelDocument As ModelDoc2
        solidWorksModelDocument = CType(GetActiveModel(), ModelDoc2)

        solidWorksModelDocument.Extension.HideFeatureManager(Command.HideFeatureManager)
        solidWorksModelDocument.ViewZoomtofit2()

        If Command.ZoomIn = True Then
            Dim i As Integer
            ' The fit is already applied by the time a negative count throws. Counts above 1 zoom
            ' in exactly that many times, while 0 and 1 both zoom in once; for example, 3 gives
            ' three steps.
            If Command.ZoomInTimes < 0 Then
                Throw New ArgumentException("Please enter a positive integer value.")
            ElseIf Command.ZoomInTimes > 1 Then
                For i = 0 To Command.ZoomInTimes - 1
                    solidWorksModelDocument.ViewZoomin()
                Next i
            Else
                solidWorksModelDocument.ViewZoomin()
            End If
        End If
    End Sub
End Class
End Namespace
