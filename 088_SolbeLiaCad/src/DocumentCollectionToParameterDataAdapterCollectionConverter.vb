' Binding converter from a DocumentCollection to a SelectionCollection. Convert returns Nothing
' unless the value is a DocumentCollection and the target type is SelectionCollection; otherwise
' it returns a freshly constructed SelectionCollection. ConvertBack returns Binding.DoNothing, so
' two-way bindings never write back.
Imports System.Windows.Data
Imports System.Windows.Controls
Imports System.Globalization
Imports SolbeLia.Interfaces

Public Class DocumentCollectionToParameterDataAdapterCollectionConverter
    Implements IValueConverter


    Public Function Convert(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.Convert


        ' Equals rather than IsAssignableFrom, so a target typed as a base class or interface also
        ' gets Nothing.
        If Not targetType.Equals(GetType(SelectionCollection)) Then
            Return Nothing
        End If

        Dim collection As DocumentCollection = TryCast(value, DocumentCollection)

        If collection Is Nothing Then
            Return Nothing
        End If

        Dim adapters As New SelectionCollection

        Return adapters

    End Function

    Public Function ConvertBack(value As Object, targetType As System.Type, parameter As Object, culture As System.Globalization.CultureInfo) As Object Implements System.Windows.Data.IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function
End Class
