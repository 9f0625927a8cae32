' Moves a drawing view to a position given as comma-separated numbers, optionally rescaling it to
' fit a box. Execute selects the named view, splits the position text and sends two values to
' SetPositionOnly or four to SetScaleAndPosition. Both paths convert the numbers by dividing by
' 1000, negate axes by sheet-origin flags, and multiply by the sheet scale when asked. They then
' shift the point from the chosen view anchor to the view centre and from the chosen sheet corner
' to the bottom-left origin before writing view.Position. The rescale path sets ScaleDecimal
' before the final placement.
Imports SolbeLia.Interfaces.Cad
Imports System.Numerics

Namespace SolbeLia.SolidWorks.CadSession
Public Class SetViewPositionCommandImplementation
    Inherits ModelingCommandImplementation(Of SetViewPositionCommand)
    Friend Sub New(info As SetViewPositionCommand, context As DocumentContext)
        MyBase.New(info, context)
    End Sub
    Public Overrides Sub Execute(token As System.Threading.CancellationToken)
        Dim activeDoc As Global.SolidWorks.Interop.sldworks.ModelDoc2 = GetActiveModel()
        ' The view is found by name as a DRAWINGVIEW, and GetSelectedObject6(1, -1) then reads the
        ' first selected item, so selection must succeed before the cast.
        SelectById(activeDoc, Command.EffectiveSelectionName, "DRAWINGVIEW")
        'Set current view
        Dim view As Global.SolidWorks.Interop.sldworks.View = CType(activeDoc.SelectionManager, Global.SolidWorks.Interop.sldworks.SelectionMgr).GetSelectedObject6(1, -1)
        Dim VectorArray As String
        'Declaring variables for the method
        Dim pv As String()
        'Setting the variable equal to the global coordinates, spliting by commas
        VectorArray = Command.PositionValues
        ' An empty string still splits into one element, so it falls into Case 1 and throws rather
        ' than reaching a setter.
        pv = VectorArray.Split(","c)
        Select Case pv.Length
            Case 1
                Throw New ArgumentException("Please provide at least 2 position values")
            Case 2
                SetPositionOnly(view, pv)
            Case 3
                Throw New ArgumentException("Too few arguments")
            Case 4
                SetScaleAndPosition(view, pv)
            Case Else
                Throw New ArgumentException("Too many arguments")
        End Select
        ' Redrawing only after Position or ScaleDecimal changes makes the new placement visible on
        ' screen.
        activeDoc.GraphicsRedraw2()
    End Sub
    Private Function FromSheetScale(view As Global.SolidWorks.Interop.sldworks.View, value As Double) As Double
        If Command.UseSheetScale Then
            Dim props As Double() = CType(view.Sheet.GetProperties2, Array).Cast(Of Double).ToArray
            Dim pw = props(2)
            Dim ph = props(3)
            Dim sheetScale = pw / ph
            Return value / sheetScale
        End If
        Return value
    End Function
    Private Function ToSheetScale(view As Global.SolidWorks.Interop.sldworks.View, value As Double) As Double
        If Command.UseSheetScale Then
            Dim props As Double() = CType(view.Sheet.GetProperties2, Array).Cast(Of Double).ToArray
            Dim pw = props(2)
            Dim ph = props(3)
            Dim sheetScale = pw / ph
            Return value / sheetScale
        End If
        Return value
    End Function
    ''' <summary>
    ''' The scale is the ratio of sheet property entries 2 and 3; for example, 1 and 2 give 0.5.
    ''' </summary>
    Private Function GetSheetScale(view As Global.SolidWorks.Interop.sldworks.View) As Single
        Dim props As Double() = CType(view.Sheet.GetProperties2, Array).Cast(Of Double).ToArray
        Dim pw = props(2)
        Dim ph = props(3)
        Return CSng(pw / ph)
    End Function
    ''' <summary>
    ''' Entries 5 and 6 of the same property array give the sheet width and height, which are used
    ''' to move between sheet corners.
    ''' </summary>
    Private Function GetSheetSize(view As Global.SolidWorks.Interop.sldworks.View) As Vector2
        Dim props As Double() = view.Sheet.GetProperties2
        Dim w = props(5)
        Dim h = props(6)
        Return New Vector2(CSng(w), CSng(h))
    End Function
    ''' <summary>
    ''' Converts a point given at one anchor of the view box into the view centre by adding or
    ''' subtracting half of the diagonal. For example, with a diagonal of (0.1, 0.06) and the
    ''' BottomLeft anchor at (0.05, 0.05), the result is (0.1, 0.08). TopLeft adds (dx, -dy)/2,
    ''' moving right and down.
    ''' </summary>
    Private Function TranslateUsingViewOrigin(position As Vector2, anchor As SheetOrigin, diagonal As Vector2) As Vector2
        Dim rightUpVector As New Vector2(diagonal.X, -diagonal.Y)
        Dim rightVector As New Vector2(diagonal.X, 0)
        Dim upVector As New Vector2(0, diagonal.Y)
        Select Case anchor
            Case SheetOrigin.TopLeft
                position += rightUpVector / 2
            Case SheetOrigin.MiddleLeft
                position += rightVector / 2
            Case SheetOrigin.BottomLeft
                position += diagonal / 2
            Case SheetOrigin.TopCenter
                position -= upVector / 2
            Case SheetOrigin.TopRight
                position -= diagonal / 2
            Case SheetOrigin.MiddleRight
                position -= rightVector / 2
            Case SheetOrigin.BottomRight
                position -= rightUpVector / 2
            Case SheetOrigin.BottomCenter
                position += upVector / 2
            Case SheetOrigin.MiddleCenter
                ' Nothing
        End Select
        Return position
    End Function
    ''' <summary>
    ''' Rebases a point measured from the chosen sheet corner or edge midpoint onto the bottom-left
    ''' sheet origin. For example, on a 0.42 by 0.297 sheet with the TopRight origin, the whole
    ''' sheet size is added, so (-0.05, -0.03) becomes (0.37, 0.267).
    ''' </summary>
    Private Function TranslateUsingSheetOrigin(position As Vector2, origin As SheetOrigin, diagonal As Vector2) As Vector2
        Dim rightVector As New Vector2(diagonal.X, 0)
        Dim upVector As New Vector2(0, diagonal.Y)
        Select Case origin
            Case SheetOrigin.BottomLeft
                'nothing
            Case SheetOrigin.BottomRight
                position += rightVector
            Case SheetOrigin.TopLeft
                position += upVector
            Case SheetOrigin.TopRight
                position += diagonal
            Case SheetOrigin.BottomCenter
                position += rightVector / 2
            Case SheetOrigin.TopCenter
                position += rightVector / 2 + upVector
            Case SheetOrigin.MiddleLeft
                position += upVector / 2
            Case SheetOrigin.MiddleCenter
                position += diagonal / 2
            Case SheetOrigin.MiddleRight
                position += rightVector + upVector / 2
        End Select
        Return position
    End Function
    Private Function SetPositionOnly(view As Global.SolidWorks.Interop.sldworks.View, positionValues As String()) As Boolean
        Dim sheetScale = GetSheetScale(view)
        Dim numericalValues = positionValues.Select(Function(s) CSng(s))
        ' For example, "150,100" becomes (0.15, 0.10).
        Dim p As Vector2 = New Vector2(numericalValues(0), numericalValues(1)) / 1000

        ' Offsets are negated on each axis whose origin flag is set, so they run toward the sheet
        ' interior once TranslateUsingSheetOrigin adds the sheet extent.
        If Command.SheetOrigin.HasFlag(SheetOrigin.BottomRight) Then
            p.X *= -1
        End If
        If Command.SheetOrigin.HasFlag(SheetOrigin.TopLeft) Then
            p.Y *= -1
        End If
        If Command.UseSheetScale Then
            'handle sheet scale
            p *= sheetScale
        End If

        ' The current outline of the view supplies its size, because the anchor shift in this path
        ' uses the view as it is now.
        Dim outline = CType(view.GetOutline(), Double()).Select(Function(d) CSng(d))
        Dim v0 As New Vector2(outline(0), outline(1))
        Dim v1 As New Vector2(outline(2), outline(3))
        Dim diagonal = v1 - v0

        ' Set view origin

        p = TranslateUsingViewOrigin(p, Command.ViewOrigin, diagonal)

        ' Set sheet origin

        Dim sheetSize = GetSheetSize(view)
        p = TranslateUsingSheetOrigin(p, Command.SheetOrigin, sheetSize)

        Dim values As Double() = {p.X, p.Y}
        view.Position = values

        Return True
    End Function
    Private Function SetScaleAndPosition(view As Global.SolidWorks.Interop.sldworks.View, positionValues As String()) As Boolean
        Dim numericalValues = positionValues.Select(Function(s) CSng(s))
        ' The first pair is the anchor point, and it gets the same origin flip as in
        ' SetPositionOnly. The second pair is not flipped.
        Dim bl As Vector2 = New Vector2(numericalValues(0), numericalValues(1)) / 1000
        'handle sheet origin
        If Command.SheetOrigin.HasFlag(SheetOrigin.BottomRight) Then
            bl.X *= -1
        End If
        If Command.SheetOrigin.HasFlag(SheetOrigin.TopLeft) Then
            bl.Y *= -1
        End If

        Dim ur As Vector2 = New Vector2(numericalValues(2), numericalValues(3)) / 1000
        'handle sheet scale
        Dim sheetScale = GetSheetScale(view)
        If Command.UseSheetScale Then
            bl *= sheetScale
            ur *= sheetScale
        End If

        Dim diagonal As Vector2
        ' In this mode the second pair is taken directly as the width and height of the target
        ' box. Otherwise, the second pair is a top-right corner and must lie strictly above and to
        ' the right of the first.
        If Command.DefineViewSizeByWidthAndHeight Then
            diagonal = ur
        Else
            If bl.X >= ur.X OrElse
                bl.Y >= ur.Y Then
                Throw New CoordinatePointException("Bottom-left coordinate must be less than top-right coordinate.")
            Else
                diagonal = ur - bl
            End If
        End If


        Dim outline As Double() = view.GetOutline()
        Dim v0 As New Vector2(outline(0), outline(1))
        Dim v1 As New Vector2(outline(2), outline(3))
        Dim vd As Vector2 = v1 - v0
        'rescale
        Dim newScaleDecimal = GetNewScale(view, vd, diagonal)
        view.ScaleDecimal = newScaleDecimal


        'get new outline
        outline = view.GetOutline()
        v0 = New Vector2(outline(0), outline(1))
        v1 = New Vector2(outline(2), outline(3))
        vd = v1 - v0

        ' Set view origin

        bl = TranslateUsingViewOrigin(bl, Command.ViewOrigin, diagonal)


        ' Set sheet origin

        Dim sheetSize = GetSheetSize(view)
        bl = TranslateUsingSheetOrigin(bl, Command.SheetOrigin, sheetSize)

        Dim values As Double() = {bl.X, bl.Y}
        view.Position = values

        Return True
    End Function
    Private Class CoordinatePointException
        Inherits System.ArgumentException
        Sub New(message As String)
            MyBase.New(message)
        End Sub
    End Class
    ''' <summary>
    ''' Chooses the smaller of the two axis ratios so the view fits inside the target box while
    ''' keeping its aspect ratio. For example, a current diagonal of (0.2, 0.1) and a target of
    ''' (0.1, 0.1) give rx 0.5 and ry 1, so the current scale is multiplied by 0.5.
    ''' </summary>
    Private Function GetNewScale(view As Global.SolidWorks.Interop.sldworks.View, currentDiagonal As Vector2, targetDiagonal As Vector2) As Double
        Dim rx As Double = targetDiagonal.X / currentDiagonal.X
        Dim ry As Double = targetDiagonal.Y / currentDiagonal.Y
        If rx > ry Then
            Return ry * view.ScaleDecimal
        End If
        Return rx * view.ScaleDecimal
    End Function
    Private _scalingOps As New Dictionary(Of String, Func(Of Double, Double, Double)) From {
            {"*", Function(x, y) x * y},
            {"/", Function(x, y) x / y}
        }
    'Returns a double{w,h}.
    Private Function GetSheetScale() As Double()
        ' This overload reads the current sheet of the active drawing instead of a view's sheet,
        ' and returns the two scale entries unreduced.
        Dim props As Double() = CType(CType(GetActiveModel(), Global.SolidWorks.Interop.sldworks.DrawingDoc).GetCurrentSheet, Global.SolidWorks.Interop.sldworks.Sheet).GetProperties2
        Dim pw = props(2)
        Dim ph = props(3)
        Return {pw, ph}
    End Function
    Private Function AdjustValueToSheetScale(sheetScale As Double(), value As Double) As Double
        ' When the first entry is larger, the value is multiplied by it; otherwise it is divided
        ' by the second. For example, entries (2, 1) and a value of 5 give 10, while entries (1,
        ' 2) give 2.5.
        If sheetScale(0) > sheetScale(1) Then
            Return _scalingOps("*")(value, sheetScale(0))
        End If
        Return _scalingOps("/")(value, sheetScale(1))
    End Function

End Class
End Namespace
