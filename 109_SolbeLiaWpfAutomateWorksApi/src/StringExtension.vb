' Markup extension that binds a target property to a StringRange over the named range, forwarding
' Indirect from the base class.
Imports System.Windows


Public Class StringExtension
  Inherits RangeExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  Public Sub New(ByVal rangeName As String, ByVal indirect As Boolean)
    MyBase.New(rangeName, indirect)
  End Sub

  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    Return New StringRange(targetObject, Me.RangeName, Me.Indirect)
  End Function

End Class
