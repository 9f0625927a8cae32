' Markup extension that binds a target property to a ListRange over the named workbook range,
' forwarding Indirect from the base class and its own Transpose flag.
Imports System.Windows
Imports System.Windows.Markup


Public Class ListExtension
  Inherits RangeExtension

  Public Sub New()

  End Sub

  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  Public Sub New(ByVal rangeName As String, ByVal transpose As Boolean)
    MyBase.New(rangeName)

    Me._transpose = transpose
  End Sub

  ''' <summary>
  ''' Set by the three-argument constructor or by the Transpose property, so a positional or a named
  ''' Transpose in XAML ends up in the same field.
  ''' </summary>
  Private _transpose As Boolean

  ''' <summary>
  ''' ConstructorArgument maps this property to the constructor parameter "transpose" so XAML
  ''' serialization can write it back positionally.
  ''' </summary>
  <ConstructorArgument("transpose")>
  Public Property Transpose As Boolean
    Get
      Return Me._transpose
    End Get
    Set(ByVal value As Boolean)
      Me._transpose = value
    End Set
  End Property

  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    Return New ListRange(targetObject, Me.RangeName, Me.Indirect, Me._transpose)
  End Function

End Class
