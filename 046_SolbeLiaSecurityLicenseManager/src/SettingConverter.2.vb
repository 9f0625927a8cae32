' Pass-through converter that SettingExtension attaches to each My.Settings binding it builds,
' carrying the setting's name; both directions return the value unchanged, so the binding acts as
' though nothing were converted.
Imports System.Windows.Data
Imports System.Globalization

Public Class SettingConverter
    Implements IValueConverter

#Region "Construction"

    ''' <summary>
    ''' The name is fixed here and read-only afterwards.
    ''' </summary>
    Public Sub New(name As String)
        _name = name
    End Sub

#End Region

#Region "Properties"

    Private _name As String
    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

#End Region

#Region "IValueConverter Implementation"

    Public Function Convert(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.Convert
        Return value
    End Function

    Public Function ConvertBack(value As Object, targetType As Type, parameter As Object, culture As CultureInfo) As Object Implements IValueConverter.ConvertBack
        Return value
    End Function

#End Region
End Class
