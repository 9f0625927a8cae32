Imports System.Windows

''' <summary>
''' Represents markup extension that yields an instance of a <see cref="BooleanRange"/> type.
''' </summary>
Public Class BooleanExtension
  Inherits RangeExtension

  ''' <summary>
  ''' With these defaults, a cell holding True or False maps directly. The three-argument
  ''' constructor replaces both defaults.
  ''' </summary>
  Private _trueValue As Object = True
  Private _falseValue As Object = False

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
  ''' <param name="trueValue">An instance representing underlying value as "true".</param>
  ''' <param name="falseValue">An instance representing underlying value as "false".</param>
  Public Sub New(ByVal rangeName As String, ByVal trueValue As Object, ByVal falseValue As Object)
    MyBase.New(rangeName)
    ' A value passed here may be Nothing; it is stored as given.
    _trueValue = trueValue
    _falseValue = falseValue
  End Sub

  ''' <summary>
  ''' Gets or sets the value representing underlying value as "true".
  ''' </summary>
  ''' <value>Represents value as "true".</value>
  Public Property TrueValue As Object
    Get
      Return _trueValue
    End Get
    Set(ByVal value As Object)
      _trueValue = value
    End Set
  End Property

  ''' <summary>
  ''' Gets or sets the value representing underlying value as "false".
  ''' </summary>
  ''' <value>Represents value as "false".</value>
  Public Property FalseValue As Object
    Get
      Return _falseValue
    End Get
    Set(ByVal value As Object)
      _falseValue = value
    End Set
  End Property

  ''' <summary>
  ''' The range receives the true and false values as they stand at this call. Assigning new
  ''' values later does not reach a range that has already been created.
  ''' </summary>
  Protected Overrides Function CreateRange(ByVal targetObject As FrameworkElement) As Range
    Return New BooleanRange(targetObject, RangeName, _trueValue, _falseValue, Indirect)
  End Function
End Class
