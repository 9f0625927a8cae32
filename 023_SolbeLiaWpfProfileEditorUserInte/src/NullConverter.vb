Imports System.Windows.Data
Imports System.Windows
Imports SolbeLia.ObveVik

''' <summary>
''' Converts nulls, replacing null with a nullobject or returning the non-null object back.
''' </summary>
Public Class NullConverter
    Implements IValueConverter

    ''' <summary>
    ''' A null becomes a NullPlaceholder so the target always has an object to show. ConvertBack
    ''' turns the placeholder back into null.
    ''' </summary>
    Public Function Convert(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert
        'if null, return a placeholder object
        If value Is Nothing Then Return New NullPlaceholder
        Return value
    End Function

    ''' <summary>
    ''' Convert creates a new placeholder on every call, so ConvertBack matches on the type, not
    ''' on a particular instance.
    ''' </summary>
    Public Function ConvertBack(ByVal value As Object, ByVal targetType As System.Type, ByVal parameter As Object, ByVal culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        'if value parameter itself is null, then the value may not have been set yet, so return null instead of
        'the placeholder object
        If value Is Nothing Then Return value

        'if value parameter is a placeholder object, return null, otherwise pass through the parameter as normal 
        If (TypeOf value Is NullPlaceholder) Then
            Return Nothing
        Else
            Return value
        End If
    End Function
End Class

''' <summary>
''' Provides a null converter.
''' </summary>
Public Class NullConverterExtension
    Inherits System.Windows.Markup.MarkupExtension

    ''' <summary>
    ''' Each use in XAML gets its own converter instance.
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Return (New NullConverter)
    End Function

End Class
