' Decides, for an XML element bound from the profile, whether it is a direct child of a ContentRow
' element. The boxed Boolean result is meant for a binding, and ConvertBack never pushes a value
' back.
Imports System.Xml.Linq

Public Class ContentRowConverter
    Implements System.Windows.Data.IValueConverter

    Public Function Convert(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim elt As XElement = TryCast(value, XElement)
        If elt IsNot Nothing Then

            ' Container elements are excluded before the parent test, so a GroupBox or TabControl
            ' directly under ContentRow still yields False.
            Select Case elt.Name.LocalName
                Case "GroupBox",
                    "TabControl"
                    Return False
            End Select

            'check parent name
            If elt.Parent IsNot Nothing Then
                If elt.Parent.Name.LocalName.Equals("ContentRow") Then
                    Return True
                End If
            End If
        End If

        Return False
    End Function

    Public Function ConvertBack(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return System.Windows.Data.Binding.DoNothing
    End Function
End Class
