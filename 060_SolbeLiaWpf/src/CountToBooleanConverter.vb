' Turns a count into a boolean for bindings: the result is True when the bound number reaches
' TrueLimit. TrueLimit is a dependency property, so XAML can set or bind it. The constructor sets
' it to 1, so a count of 0 gives False and a count of 1 or 3 gives True.
Imports System
Imports System.Globalization
Imports System.Text
Imports System.Windows
Imports System.Windows.Data

Public Class CountToBooleanConverter
    Inherits DependencyObject
    Implements IValueConverter

    Public Shared ReadOnly TrueLimitProperty As DependencyProperty = DependencyProperty.Register("TrueLimit", GetType(Integer), GetType(CountToBooleanConverter), New FrameworkPropertyMetadata(Nothing))

    Private lowerLimit As Integer = 0 ' => false

    Public Sub New()
        Me.TrueLimit = 1 ' => true
    End Sub

    Public Property TrueLimit() As Integer
        Get
            Return GetValue(TrueLimitProperty)
        End Get
        Set(value As Integer)
            Me.SetValue(TrueLimitProperty, value)
        End Set
    End Property

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim answer = CInt(value) >= Me.TrueLimit
        Return answer
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Binding.DoNothing tells the binding to leave the source unchanged, so the conversion
        ' works in one direction only.
        Return Binding.DoNothing
    End Function

End Class
