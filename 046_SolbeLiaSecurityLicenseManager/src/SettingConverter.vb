' Pass-through converter that returns values unchanged in both directions; it only carries the
' setting name, which SettingExtension attaches to each binding it builds.
Imports System
Imports System.Globalization
Imports System.Windows.Data

Public Class SettingConverter : Implements IValueConverter
    Private _name As String

    ''' <summary>
    ''' The name is stored for reference only; neither conversion reads it.
    ''' </summary>
    Public Sub New(name As String)
        _name = name
    End Sub
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property
    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object _
      Implements IValueConverter.Convert
        Return value
    End Function
    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) _
      As Object Implements IValueConverter.ConvertBack
        Return value
    End Function
End Class
