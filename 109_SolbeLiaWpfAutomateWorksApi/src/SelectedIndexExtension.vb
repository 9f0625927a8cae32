Imports System.Windows


Public Class SelectedIndexExtension
  Inherits RangeExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  Private minimumValue As Integer?
  Private maximumValue As Integer?

  Public Sub New(ByVal rangeName As String, ByVal minValue As Integer?, ByVal maxValue As Integer?)
    MyBase.New(rangeName)
    Me.minimumValue = minValue
    Me.maximumValue = maxValue
  End Sub

  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    ' -1 is the index a Selector reports when nothing is selected, so when no minimum is given a
    ' minimum of -1 keeps an empty selection valid.
    Return New IntegerRange(targetObject, Me.RangeName, If(Me.minimumValue, -1I), Me.maximumValue, Me.Indirect, True)
  End Function

End Class
