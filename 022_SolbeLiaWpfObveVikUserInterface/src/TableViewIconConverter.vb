' Turns a table-view icon key string into a new 16x16 visual element. Fixed keys map to specific
' icon classes, "Item" maps to an explicitly sized ItemIcon, and "PlaceHolder" maps to an empty
' Grid of the same size. A fresh element is returned on every call, and empty or unknown keys give
' Nothing.
Imports SolbeLia.Wpf.Icons
Imports System.Windows
Imports System.Windows.Data
Imports System.Globalization
Imports System.Windows.Controls

Public Class TableViewIconConverter
    Implements IValueConverter

#Region " Methods "

#Region " IValueConverter Implement"

    Public Function Convert(ByVal value As Object, ByVal targetType As Type, ByVal parameter As Object, ByVal culture As CultureInfo) As Object Implements IValueConverter.Convert
        Dim _icon As String = TryCast(value, String)
        If String.IsNullOrEmpty(_icon) Then
            Return Nothing
        Else
            ' Matching is exact and case-sensitive, so "part" gives Nothing while "Part" gives a
            ' PartIcon16x16.
            Select Case _icon
                Case "Configuration"
                    Return New ConfigurationIcon16x16
                Case "ConfigurationGrayscale"
                    Return New ConfigurationGrayscaleIcon16x16
                Case "CutListItem"
                    Return New CutListItemIcon16x16
                Case "Part"
                    Return New PartIcon16x16
                Case "Assembly"
                    Return New AssemblyIcon16x16
                Case "Drawing"
                    Return New DrawingIcon16x16
                Case "Collapsed"
                    Return New CollapsedIcon16x16
                Case "Expanded"
                    Return New ExpandedIcon16x16
                Case "Item"
                    ' ItemIcon is sized to 16 by 16 here to match the other entries.
                    Return New ItemIcon() With {.Width = 16, .Height = 16}
                Case "PlaceHolder"
                    ' The empty Grid draws nothing yet still takes up the same 16 by 16 space as
                    ' the icons.
                    Return New Grid() With {.Width = 16, .Height = 16}
                Case Else
                    Return Nothing
            End Select
        End If
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return Binding.DoNothing
    End Function

#End Region

#End Region

End Class
