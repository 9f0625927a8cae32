' Markup extension that binds a target property to a VisibilityRange, handing it one value for
' each of the Visible, Collapsed and Hidden states.
Imports System.Windows
Imports System.Windows.Markup


Public Class VisibilityExtension
  Inherits RangeExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  Public Sub New(ByVal rangeName As String, ByVal visibleValue As Object, ByVal collapsedValue As Object, ByVal hiddenValue As Object)
    MyBase.New(rangeName)

    Me._visibleValue = visibleValue
    Me._collapsedValue = collapsedValue
    Me._hiddenValue = hiddenValue
  End Sub

  ''' <summary>
  ''' Each value defaults to the enum member's name ("Visible", "Collapsed" and "Hidden"), matching
  ''' the defaults in Workbook.CreateVisibilityRange. The four-argument constructor overwrites these
  ''' backing fields.
  ''' </summary>
  Public Property VisibleValue As Object = Visibility.Visible.ToString

  Public Property CollapsedValue As Object = Visibility.Collapsed.ToString

  Public Property HiddenValue As Object = Visibility.Hidden.ToString

  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    Return New VisibilityRange(targetObject, Me.RangeName, Me._visibleValue, Me._collapsedValue, Me._hiddenValue, Me.Indirect)
  End Function

End Class
