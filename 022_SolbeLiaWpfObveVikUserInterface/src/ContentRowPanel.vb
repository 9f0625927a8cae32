Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Controls

''' <summary>
''' Lays out a grid row's cells left to right. Cells with a set width keep it, and cells without
''' one share what is left equally.
''' </summary>
Public Class ContentRowPanel
    Inherits Panel

    Protected Overrides Function MeasureOverride(availableSize As Size) As Size

        Dim desiredSize As New Size(0, 0)

        For Each element As UIElement In InternalChildren
            element.Measure(availableSize)
            ' Asks for the summed width of all cells and the tallest cell's height.
            desiredSize.Width += element.DesiredSize.Width
            desiredSize.Height = Math.Max(desiredSize.Height, element.DesiredSize.Height)
        Next

        ' When the space is finite the panel claims all of it, so the row fills its parent.
        If Double.IsPositiveInfinity(availableSize.Width) = False Then
            desiredSize.Width = availableSize.Width
        End If
        If Double.IsPositiveInfinity(availableSize.Height) = False Then
            desiredSize.Height = availableSize.Height
        End If

        Return desiredSize
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size

        Dim childCount As Integer = Me.InternalChildren.Cast(Of UIElement)().Count(Function(element) element.Visibility <> System.Windows.Visibility.Collapsed)
        ' With no visible children there is nothing to arrange; collapsed children take no width.
        If childCount = 0 Then Return finalSize 'No need to rearrange the controls

        Dim numberOfUniformWith As Integer = 0

        'Measure totalwidth of fixed with
        Dim totalFixedWidth As Double = 0
        Dim controlPresenter As IControlPresenter
        Dim controlWidth As Double
        For Each element As UIElement In Me.InternalChildren
            If element.Visibility = System.Windows.Visibility.Collapsed Then Continue For
            ' A presenter's Width takes priority over the element's own Width.
            controlPresenter = GetControlPresenter(element)
            controlWidth = Double.NaN
            If controlPresenter IsNot Nothing Then
                controlWidth = controlPresenter.Width
            Else
                Dim target = TryCast(element, FrameworkElement)
                If target IsNot Nothing Then controlWidth = target.Width
            End If

            If Double.IsNaN(controlWidth) Then Continue For
            ' Counts cells with a set width. Cells with a NaN width are skipped and handled by
            ' the uniform share below.
            numberOfUniformWith += 1
            totalFixedWidth += element.DesiredSize.Width
        Next

        'Calculate the uniform width for the controls with NaN Width
        Dim uniformWidth As Double = 0

        'If the total fixed width is bigger than the actual width of the header panel reduce the uniform width
        If totalFixedWidth > finalSize.Width Then
            ' Caps the fixed total so the shared width can never go negative. Width-less cells
            ' get 0 when fixed cells already fill the row.
            totalFixedWidth = finalSize.Width
        End If
        Dim uniformColumnCount As Integer = childCount - numberOfUniformWith
        If uniformColumnCount > 0 Then
            ' Example: width 500, fixed cells 100 + 60, and three width-less cells give (500 -
            ' 160) / 3 = 113.33, rounded to 113.
            uniformWidth = (finalSize.Width - totalFixedWidth) / uniformColumnCount
            uniformWidth = Math.Round(uniformWidth)
        End If

        'Layout the Children
        Dim position As Double = 0
        For Each child As UIElement In Me.InternalChildren
            Dim collectionControlPresenter = GetControlPresenter(child)
            Dim collectionControlWidth As Double = Double.NaN

            If collectionControlPresenter IsNot Nothing Then
                collectionControlWidth = collectionControlPresenter.Width
            Else
                Dim target = TryCast(child, FrameworkElement)
                If target IsNot Nothing Then collectionControlWidth = target.Width
            End If

            Dim columnWidth As Double = 0
            If Double.IsNaN(collectionControlWidth) = False Then
                columnWidth = child.DesiredSize.Width
            Else
                columnWidth = If(child.Visibility = System.Windows.Visibility.Collapsed, 0, uniformWidth)
            End If

            'Check if not overstepping the total width of the previous column
            Dim applyFillerColumn = False
            ' A cell that would cross the right edge is cut to the space left. Cells after it
            ' are arranged with no width at the right edge.
            If position + columnWidth > finalSize.Width Then
                columnWidth = finalSize.Width - position
                applyFillerColumn = True
            End If

            ' Each cell keeps its own desired height rather than the row height.
            child.Arrange(New Rect(position, 0, columnWidth, child.DesiredSize.Height))
            position += columnWidth

            If applyFillerColumn = True Then position = finalSize.Width

        Next

        Return finalSize
    End Function

    Private Function GetControlPresenter(item As UIElement) As IControlPresenter
        ' Cells are ContentPresenters whose Content may be an IControlPresenter. Anything else
        ' returns Nothing.
        Dim container = TryCast(item, ContentPresenter)
        If container Is Nothing OrElse container.Content Is Nothing Then Return Nothing
        Return TryCast(container.Content, IControlPresenter)
    End Function

End Class
