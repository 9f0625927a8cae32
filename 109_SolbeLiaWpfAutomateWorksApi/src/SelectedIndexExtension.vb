Imports System.Windows


Public Class SelectedIndexExtension
  Inherits RangeExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  Public Sub New(ByVal rangeName As String, ByVal minValue As Integer?, ByVal maxValue As Integer?)
    MyBase.New(rangeName)
  End Sub

  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    ' -1 is the index a Selector reports when nothing is selected, so a minimum of -1 keeps an
    ' empty selection valid.
    Return New IntegerRange(targetObject, Me.RangeName, -1I, Nothing, Me.Indirect, True)
  End Function

End Class
