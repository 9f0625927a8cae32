' Two-way converter between Uri objects and their text for bindings. It exists as a single shared
' instance, and XAML reaches it through UriConverterExtension, so every markup use shares that one
' converter.
Imports System.Globalization
Imports System.Windows.Data
Imports System.Windows.Markup

Public Class UriConverter : Implements IValueConverter

#Region "Private Constructor"

    ''' <summary>
    ''' Private, so the shared Instance is the only converter object.
    ''' </summary>
    Private Sub New()

    End Sub

#End Region

#Region "Public Shared Properties"

    Private Shared _instance As New UriConverter

    Public Shared ReadOnly Property Instance As UriConverter
        Get
            Return _instance
        End Get
    End Property

#End Region

#Region "Public Members"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        ' Nothing passes through unchanged; a value that is not a Uri throws InvalidCastException.
        Return If(value Is Nothing, Nothing, CType(value, Uri).ToString())
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Dim result As Uri = Nothing

        ' Only absolute text parses; relative text such as "page.html", or unparsable input,
        ' leaves result as Nothing, which is returned.
        Uri.TryCreate(CStr(value), UriKind.Absolute, result)

        Return result
    End Function

#End Region

End Class

Public Class UriConverterExtension : Inherits MarkupExtension

#Region "Public Constructor"

    Public Sub New()

    End Sub

#End Region

#Region "Public Members"

    Public Overrides Function ProvideValue(serviceProvider As IServiceProvider) As Object
        Return UriConverter.Instance
    End Function

#End Region

End Class
