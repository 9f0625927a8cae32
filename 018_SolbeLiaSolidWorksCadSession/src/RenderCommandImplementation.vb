' Renders the active SolidWorks view to an image file with the ray-trace renderer, taking size,
' render type and contour/cartoon mode from the command. The renderer is closed whether or not
' rendering succeeded. A failure is then reported as InvalidOperationException naming the file.
Imports SolbeLia.Interfaces.Cad
Imports SolidWorks.Interop.sldworks
Imports System.Threading

Namespace SolbeLia.SolidWorks.CadSession
Public Class RenderCommandImplementation
    Inherits ModelingCommandImplementation(Of RenderCommand)

    Friend Sub New(info As RenderCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub

    Public Overrides Sub Execute(token As CancellationToken)
        Dim swApp As SldWorks = Context.SolidWorks
        Dim model As ModelDoc2 = GetActiveModel()

        Dim swRayTraceRenderer As IRayTraceRenderer = swApp.GetRayTraceRenderer(1)
        Dim rendererOptions As RayTraceRendererOptions = swRayTraceRenderer.RayTraceRendererOptions

        rendererOptions.UseSolidWorksViewAspectRatio = True
        ' Both dimensions must be nonzero to override the size. If either is 0, as in 1920 by 0,
        ' the output keeps the view's aspect ratio.
        If Command.Width <> 0 AndAlso Command.Height <> 0 Then
            rendererOptions.UseSolidWorksViewAspectRatio = False
            rendererOptions.ImageWidth = Command.Width
            rendererOptions.ImageHeight = Command.Height
        End If
        rendererOptions.RenderType = CInt(Command.RenderType)
        rendererOptions.ContourCartoonRenderingEnabled = Command.EnableContourCartoonRendering
        Dim rendered As Boolean = swRayTraceRenderer.RenderToFile(Command.FileName, 0, 0)
        swRayTraceRenderer.CloseRayTraceRender()
        If Not rendered Then
            Throw New Global.System.InvalidOperationException("Rendering to file failed: " & Command.FileName)
        End If
    End Sub
End Class
End Namespace
