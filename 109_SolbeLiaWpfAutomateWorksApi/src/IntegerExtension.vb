Imports System.Windows

''' <summary>
''' Represents markup extension that yields an instance of a <see cref="IntegerRange"/> type.
''' </summary>
Public Class IntegerExtension
  Inherits RangeExtension

  ''' <summary>
  ''' Both bounds are nullable, so either one can be left unset. They are passed on unchanged.
  ''' </summary>
  Private _minValue As Integer?
  Private _maxValue As Integer?

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  Public Sub New()
    MyBase.New()
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="rangeName">A string specifying Excel named range.</param>
  Public Sub New(ByVal rangeName As String)
    MyBase.New(rangeName)
  End Sub

  ''' <summary>
  ''' Creates instance of the class.
  ''' </summary>
  ''' <param name="rangeName">A string specifying Excel named range.</param>
  ''' <param name="minValue">The minimum value to be used in range calculation.</param>
  ''' <param name="maxValue">The maximum value to be used in range calculation.</param>
  Public Sub New(ByVal rangeName As String, ByVal minValue As Integer?, ByVal maxValue As Integer?)
    MyBase.New(rangeName)
    ' Nothing is accepted for either bound.
    _minValue = minValue
    _maxValue = maxValue
  End Sub

  ''' <summary>
  ''' Gets or sets the minimum value to be used in range calculation.
  ''' </summary>
  ''' <value>The minimum value to be used in range calculation.</value>
  Public Property MinValue As Integer?
    Get
      Return _minValue
    End Get
    Set(ByVal value As Integer?)
      _minValue = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the maximum value to be used in range calculation.
  ''' </summary>
  ''' <value>The maximum value to be used in range calculation.</value>
  Public Property MaxValue As Integer?
    Get
      Return _maxValue
    End Get
    Set(ByVal value As Integer?)
      _maxValue = value
    End Set
  End Property

  ''' <summary>
  ''' The bounds and Indirect are passed on as they are at this call. Later changes to the
  ''' extension do not reach a range that has already been created.
  ''' </summary>
  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    Return New IntegerRange(targetObject, RangeName, _minValue, _maxValue, Indirect, False)
  End Function
End Class
