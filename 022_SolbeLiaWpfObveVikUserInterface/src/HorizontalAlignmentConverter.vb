' Converts a bound value to a HorizontalAlignment by parsing its text form. One shared instance is
' supplied to XAML by a markup extension.
Imports System.ComponentModel
Imports System.Globalization
Imports System.Windows
Imports System.Windows.Data
Imports System.Windows.Markup

<ValueConversion(GetType(Boolean), GetType(Boolean))>
Public Class HorizontalAlignmentConverter
    Implements IValueConverter

    Private Shared _instance As New HorizontalAlignmentConverter

    Private Sub New()
    End Sub

    Public Shared ReadOnly Property Instance() As HorizontalAlignmentConverter
        Get
            Return _instance
        End Get
    End Property

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.Convert

        ' A missing value stretches the element, while text that fails to parse centers it.
        If value Is Nothing Then Return HorizontalAlignment.Stretch

        Dim alignmentText As String = value.ToString

        Dim result As HorizontalAlignment = HorizontalAlignment.Center
        ' The generic TryParse is case-sensitive here, so Left becomes Left but left falls back to
        ' Center.
        If Not [Enum].TryParse(alignmentText, result) Then result = HorizontalAlignment.Center

        Return result
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements IValueConverter.ConvertBack
        ' Writing back stores the alignment's name as text, such as Right.
        Return value.ToString
    End Function

End Class

<MarkupExtensionReturnType(GetType(IValueConverter))>
Friend Class HorizontalAlignmentConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return HorizontalAlignmentConverter.Instance
    End Function
End Class
