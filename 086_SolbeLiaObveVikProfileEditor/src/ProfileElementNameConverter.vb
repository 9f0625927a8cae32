Imports System.Globalization
Imports System.Windows.Data
Imports System.Xml.Linq
Imports SolbeLia.Library.Resources

''' <summary>
''' Gives a profile element its label in the profile tree: its Name, or else its Id, followed by
''' the element's kind, which StringResource translates once the editor has set it.
''' </summary>
<ValueConversion(GetType(XElement), GetType(String))>
Public Class ProfileElementNameConverter
    Implements IValueConverter

    Private _stringResource As StringResource

    Public Property StringResource() As StringResource
        Get
            Return _stringResource
        End Get
        Set(ByVal value As StringResource)
            _stringResource = value
        End Set
    End Property

    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim element = TryCast(value, XElement)
        If element Is Nothing Then Return Binding.DoNothing

        Dim kind As String = element.Name.LocalName
        If _stringResource IsNot Nothing Then kind = _stringResource.Translate("ProfileElements." & kind, kind)

        Dim name As String = element.@Name
        If String.IsNullOrEmpty(name) Then name = element.@Id
        If String.IsNullOrEmpty(name) Then Return kind

        Return String.Format("{0} ({1})", name, kind)
    End Function

    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

End Class
