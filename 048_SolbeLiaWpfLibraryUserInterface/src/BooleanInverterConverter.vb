' Flips a Boolean in both binding directions through one shared instance, which the markup
' extension hands to XAML so bindings need no resource entry.
Imports System.Windows.Data
Imports System.Windows.Markup
Imports System.Globalization
Imports System

<ValueConversion(GetType(Boolean), GetType(Boolean))>
Public Class BooleanInverterConverter
    Implements IValueConverter

    ''' <summary>
    ''' Private, so the shared instance below is the only one.
    ''' </summary>
    Private Sub New()
    End Sub

    Private Shared _instance As New BooleanInverterConverter

    Public Shared ReadOnly Property Instance As BooleanInverterConverter
        Get
            Return _instance
        End Get
    End Property


    Public Function Convert(value As Object,
                            targetType As Type,
                            parameter As Object,
                            culture As CultureInfo) As Object _
    Implements IValueConverter.Convert
        ' CBool turns Nothing into False, so a null source shows as True; values CBool cannot
        ' convert raise InvalidCastException.
        Return Not CBool(value)
    End Function


    Public Function ConvertBack(value As Object,
                                targetType As Type,
                                parameter As Object,
                                culture As CultureInfo) As Object _
    Implements IValueConverter.ConvertBack
        Return Not CBool(value)
    End Function
End Class
