' Turns a bound XML element into a tree item icon by handing its local element name to
' IconFactory.CreateIcon.
Imports System.Xml.Linq
Imports System.Windows.Data

''' <summary>
''' This class produces icons for treeview items
''' </summary>
Public Class TreeViewIconConverter
    Implements IValueConverter

    Public Function Convert(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.Convert

        Dim elt = TryCast(value, XElement)
        Dim icon As Object = Nothing

        If elt IsNot Nothing Then
            'create icon based on element name using icon factory
            icon = IconFactory.CreateIcon(elt.Name.LocalName)
        End If

        ' When no icon comes back, or the value is not an element, Binding.DoNothing leaves the
        ' target's current value in place rather than setting it to Nothing.
        If icon IsNot Nothing Then
            Return icon
        End If

        Return Binding.DoNothing
    End Function

    Public Function ConvertBack(
        ByVal value As Object,
        ByVal targetType As System.Type,
        ByVal parameter As Object,
        ByVal culture As System.Globalization.CultureInfo
    ) As Object Implements System.Windows.Data.IValueConverter.ConvertBack

        Return Binding.DoNothing
    End Function
End Class
