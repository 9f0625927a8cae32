Option Explicit On
Option Strict On

Imports SolbeLia.Interfaces.Application
Imports System.Windows
Imports System.Windows.Controls

Public Class ContentRowPanel
  Inherits Panel

  ''' <summary>
  ''' Misst jedes einzelne Item mit dem verfügbaren Platz und rechnet die gemessenen Breiten zusammen,
  ''' die Höhe ist die des höchsten Items.
  ''' Ist der verfügbare Platz endlich, wird stattdessen dieser als Wunschgröße für das Panel zurückgegeben.
  ''' </summary>
  Protected Overrides Function MeasureOverride(availableSize As Size) As Size
    Dim totalSize As New Size()
    ' Every child is measured against the full available size, not the space left over, so the
    ' summed width can exceed it.
    For Each child As UIElement In Me.InternalChildren
      ' Measure each child to its desired size
      child.Measure(availableSize)
      ' Calc the desired width,
      totalSize.Width += child.DesiredSize.Width
      ' Maximize the height
      totalSize.Height = Math.Max(totalSize.Height, child.DesiredSize.Height)
    Next
    ' If given a finite width, let us use it
    If Not Double.IsPositiveInfinity(availableSize.Width) Then
      ' A finite slot is claimed in full whatever the children need, so the panel stretches to
      ' fill it.
      totalSize.Width = availableSize.Width
    End If

    ' If given a finite height, let us use it
    If Not Double.IsPositiveInfinity(availableSize.Height) Then
      totalSize.Height = availableSize.Height
    End If

    Return totalSize
  End Function

  Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
    ' Only children that are not collapsed are counted.
    Dim visibleChildrenCount As Integer = 0
    For Each child As UIElement In Me.InternalChildren
      If child.Visibility <> System.Windows.Visibility.Collapsed Then visibleChildrenCount += 1
    Next

    If visibleChildrenCount = 0 Then Return finalSize

    ' determine final size of explicitly sized items
    Dim numAutoSized As Integer = 0
    Dim autoSizedWidth As Double = 0.0

    ' Here numAutoSized and autoSizedWidth count children that have a fixed Width. Those children
    ' keep their measured width, and the rest share what is left.
    For Each element As UIElement In Me.InternalChildren
      If element.Visibility = System.Windows.Visibility.Collapsed Then Continue For
      ' A ContentPresenter holding an IControlPresenter takes its width from that content.
      ' Otherwise the element's own Width is used. NaN means no fixed width.
      Dim el = Me.GetControlPresenter(element)
      Dim elWidth As Double = Double.NaN
      If el IsNot Nothing Then
        elWidth = el.Width
      Else
        Dim elF = TryCast(element, FrameworkElement)
        If elF IsNot Nothing Then
          elWidth = elF.Width
        End If
      End If
      If Not Double.IsNaN(elWidth) Then
        ' Element hat eine feste Breite
        numAutoSized += 1
        autoSizedWidth += element.DesiredSize.Width
      End If
    Next

    Dim tempItemWidth As Double = 0.0
    If autoSizedWidth > finalSize.Width Then
      ' Fixed widths are capped at the panel width so the shared remainder cannot go negative.
      autoSizedWidth = finalSize.Width
    End If
    Dim tempNumNotAutoSized As Integer = visibleChildrenCount - numAutoSized
    If tempNumNotAutoSized > 0 Then
      ' For example, with a 300 wide panel, 100 of fixed widths and two other children, each of
      ' those children gets Round(200 / 2) = 100.
      tempItemWidth = (finalSize.Width - autoSizedWidth) / tempNumNotAutoSized
      tempItemWidth = Math.Round(tempItemWidth)
    End If

    Dim x1 As Double = 0.0

    For Each element As UIElement In Me.InternalChildren
      Dim el = Me.GetControlPresenter(element)
      Dim elWidth As Double = Double.NaN
      If el IsNot Nothing Then
        elWidth = el.Width
      Else
        Dim elF = TryCast(element, FrameworkElement)
        If elF IsNot Nothing Then
          elWidth = elF.Width
        End If
      End If

      Dim currentChildWidth As Double = 0.0
      If Double.IsNaN(elWidth) = False Then
        ' The size of the control has been explicitly defined.
        currentChildWidth = element.DesiredSize.Width
      Else
        ' The size of the control is determined automatically.
        currentChildWidth = If(element.Visibility = System.Windows.Visibility.Collapsed, 0.0, tempItemWidth)
      End If

      ' If the control is too wide to fit into the remaining space, then cut it to the remaining width
      ' and give further controls no width.

      Dim forceLineBreak As Boolean = False
      ' A child that would pass the right edge is cut to the remaining width. Later children are
      ' arranged with no width at the right edge.
      If x1 + currentChildWidth > finalSize.Width Then
        currentChildWidth = finalSize.Width - x1
        forceLineBreak = True
      End If

      ' Every child sits at the top with its desired height, not the final height.
      element.Arrange(New Rect(x1, 0.0, currentChildWidth, element.DesiredSize.Height))

      ' Move the starting X placement to be used in the call
      ' to Arrange on the next UIElement.

      x1 = x1 + currentChildWidth

      If forceLineBreak = True Then
        x1 = finalSize.Width
      End If


    Next


    Return finalSize
  End Function

  ''' <summary>
  ''' Get the Control Presenter from specific Items like ContentPresenter
  ''' </summary>
  Private Function GetControlPresenter(ByVal item As UIElement) As IControlPresenter
    ' Only a ContentPresenter whose content is an IControlPresenter supplies a width. Every other
    ' item gives Nothing.
    Dim presenter = TryCast(item, ContentPresenter)
    If presenter Is Nothing OrElse presenter.Content Is Nothing Then
      Return Nothing
    End If

    Return TryCast(presenter.Content, IControlPresenter)
  End Function


End Class
