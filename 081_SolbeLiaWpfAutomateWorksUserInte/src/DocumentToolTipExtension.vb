' Supplies XAML with a fresh one-way converter that turns any sequence into tooltip text with one
' item per line. The converter writes "(Nothing)" for null items.
Imports System.Windows.Markup

''' <summary>
''' Provides a document tooltip converter from XAML
''' </summary>
Public Class DocumentToolTipExtension
    Inherits MarkupExtension

    ''' <summary>
    ''' Creates a new instance of DocumentToolTipExtension
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Gets a new DocumentTooltipConverter
    ''' </summary>
    Public Overrides Function ProvideValue(ByVal serviceProvider As IServiceProvider) As Object
        Return New DocumentTooltipConverter()
    End Function
End Class

Public Class DocumentTooltipConverter
    Implements Windows.Data.IValueConverter

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.Convert
        Dim stringBuilder As New Text.StringBuilder()
        ' A value that is not a sequence, including Nothing, yields an empty string. A String
        ' value is itself enumerable, so it comes out one character per line.
        Dim valueSet = TryCast(value, IEnumerable)

        If valueSet IsNot Nothing Then
            ' The loop reuses the value parameter as its iteration variable. Example: a list of
            ' "A", Nothing, "B" gives "A", "(Nothing)" and "B", each followed by a newline.
            For Each value In valueSet
                If value Is Nothing Then
                    stringBuilder.AppendLine("(Nothing)")
                Else
                    stringBuilder.AppendLine(value.ToString())
                End If
            Next
        End If

        Return stringBuilder.ToString()
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As Globalization.CultureInfo) As Object Implements Windows.Data.IValueConverter.ConvertBack
        ' DoNothing tells the binding engine to leave the source untouched, so edits never flow
        ' back.
        Return Windows.Data.Binding.DoNothing
    End Function
End Class
