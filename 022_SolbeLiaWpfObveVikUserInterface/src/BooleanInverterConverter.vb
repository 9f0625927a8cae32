' Negates a Boolean in both binding directions. One shared instance is handed out to XAML by a
' markup extension, so bindings need no resource declaration.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

<ValueConversion(GetType(Boolean), GetType(Boolean))>
Public Class BooleanInverterConverter
    Implements IValueConverter

    ''' <summary>
    ''' Created once when the class is first used; the private constructor keeps every binding on
    ''' this one instance.
    ''' </summary>
    Private Shared _instance As New BooleanInverterConverter

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As BooleanInverterConverter
        Get
            Return _instance
        End Get
    End Property

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert
        ' CBool turns Nothing into False, so Nothing yields True; a value that CBool cannot
        ' convert throws.
        Return Not CBool(value)
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Negation is its own inverse, so writing back applies the same rule as reading.
        Return Not CBool(value)
    End Function
End Class

<MarkupExtensionReturnType(GetType(IValueConverter))>
Friend Class BooleanInverterConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return BooleanInverterConverter.Instance
    End Function
End Class
