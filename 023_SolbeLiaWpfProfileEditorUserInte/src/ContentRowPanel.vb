Imports System.Windows.Controls
Imports System.Windows
Imports System.Xaml
Imports SolbeLia.Interfaces
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Represents a panel which places children in a row like a stackpanel but also measures and arranges the items
''' so that any children with proportional width settings will stretch to fill all the available space.
''' </summary>
Public Class ContentRowPanel
    Inherits Panel

    ''' <summary>
    ''' Measure the content to consume the width of the parent. Any proportional (NaN) settings receive their equal share of
    ''' the available width that is given to the panel.
    ''' </summary>
    Protected Overrides Function MeasureOverride(availableSize As Size) As Size
        ' Every child is measured against the full available size, not the space left over.
        ' Desired width is the sum of the children; height is the tallest child.
        Dim sz = New Size(0, 0)
        For Each child As UIElement In InternalChildren
            child.Measure(availableSize)
            sz.Width += child.DesiredSize.Width
            sz.Height = Math.Max(sz.Height, child.DesiredSize.Height)
        Next

        'use the full size if we're allowed the available space
        If Double.IsPositiveInfinity(availableSize.Width) = False Then
            sz.Width = availableSize.Width
        End If
        If Double.IsPositiveInfinity(availableSize.Height) = False Then
            sz.Height = availableSize.Height
        End If
        Return sz
    End Function

    Protected Overrides Function ArrangeOverride(finalSize As Size) As Size
        'no visible children, return the default size
        Dim cnt = Me.InternalChildren.Cast(Of UIElement)().Count(Function(child) child.Visibility <> System.Windows.Visibility.Collapsed)
        If cnt = 0 Then Return finalSize

        Dim accountedFor As Integer = 0 ' number of items with applied fixed width
        Dim totalKnownWidth As Double = 0 ' the total fixed width of the items 
        ' find fixed width items and sum of the widths
        For Each child As UIElement In InternalChildren
            If child.Visibility = System.Windows.Visibility.Collapsed Then Continue For
            ' A child counts as fixed when its Width is set (not NaN). For a ContentPresenter
            ' showing an IControlPresenter, the presenter's Width decides instead. A fixed
            ' child is allotted its DesiredSize width, not its Width value.
            Dim controlPresenter = GetControlPresenter(child)
            Dim itemWidth As Double = Double.NaN
            If Not controlPresenter Is Nothing Then
                itemWidth = controlPresenter.Width
            Else
                Dim f = TryCast(child, FrameworkElement)
                If Not f Is Nothing Then
                    itemWidth = f.Width
                End If
            End If

            If Not Double.IsNaN(itemWidth) Then
                accountedFor += 1
                totalKnownWidth += child.DesiredSize.Width
            End If
        Next

        Dim proportionalItemWidth As Double = 0
        ' The cap keeps the width left for proportional children from going negative.
        If totalKnownWidth > finalSize.Width Then totalKnownWidth = finalSize.Width

        'proportional width allocated to items with no specified widths
        Dim countItemsWithPropotionalWidth As Integer = cnt - accountedFor
        If countItemsWithPropotionalWidth > 0 Then
            ' Example: final width 502, fixed children totalling 200, and three proportional
            ' children give 302/3 = 100.67. That rounds to 101 each, and the 1-pixel overshoot
            ' is clipped from the last child.
            proportionalItemWidth = ((finalSize.Width - totalKnownWidth) / countItemsWithPropotionalWidth)
            proportionalItemWidth = Math.Round(proportionalItemWidth)
        End If

        Dim allocatedWidth As Double = 0 'the total width of the items as they are arranged
        For Each child As UIElement In InternalChildren
            ' This width test must stay identical to the first pass, or the proportional count
            ' and the allocation disagree.
            Dim controlPresenter = GetControlPresenter(child)
            Dim itemWidth As Double = Double.NaN
            If Not controlPresenter Is Nothing Then
                itemWidth = controlPresenter.Width
            Else
                Dim f = TryCast(child, FrameworkElement)
                If Not f Is Nothing Then
                    itemWidth = f.Width
                End If
            End If
            
            Dim allocatedItemWidth As Double = 0
            'if the  child's width is not set and we have a proportional width, use that
            If Not Double.IsNaN(itemWidth) Then
                allocatedItemWidth = child.DesiredSize.Width
            Else
                allocatedItemWidth = If(child.Visibility = System.Windows.Visibility.Collapsed, 0, proportionalItemWidth)
            End If

            'clips the arrangement zone if we've run out of space - don't let the controls go more than full size
            Dim validWidth As Boolean = False
            ' Once the running total would pass the width, this child gets only what remains
            ' (possibly zero). Later children are arranged with no width at the right edge.
            If allocatedWidth + allocatedItemWidth > (finalSize.Width) Then
                allocatedItemWidth = finalSize.Width - allocatedWidth
                validWidth = True 'cannot let the item get any wider, we've maxed out - arrange anyway; later items get no width
            End If

            ' Children are top-aligned at their own desired height, not stretched to the row
            ' height.
            child.Arrange(New Rect(allocatedWidth, 0, allocatedItemWidth, child.DesiredSize.Height))
            allocatedWidth += allocatedItemWidth
            If validWidth Then allocatedWidth = finalSize.Width
        Next
        Return finalSize

    End Function

    ''' <summary>
    ''' Returns Nothing unless the child is a ContentPresenter whose content implements
    ''' IControlPresenter.
    ''' </summary>
    Private Function GetControlPresenter(ByVal item As UIElement) As IControlPresenter
        Dim presenter = TryCast(item, ContentPresenter)
        If presenter Is Nothing OrElse presenter.Content Is Nothing Then Return Nothing
        Return TryCast(presenter.Content, IControlPresenter)
    End Function

End Class
