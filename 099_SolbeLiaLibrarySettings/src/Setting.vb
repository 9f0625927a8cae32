Imports System.Globalization
Imports System.Xml.Linq

''' <summary>
''' Wraps one set:Setting element, whose text is the value. A setting that was never given a value
''' reads as Nothing; one set to an empty string reads as an empty string.
''' </summary>
Public Class Setting

    Private ReadOnly _settingElement As XElement
    Private ReadOnly _root As SettingResource

    Friend Sub New(ByVal settingElement As XElement, ByVal root As SettingResource)
        _settingElement = settingElement
        _root = root
    End Sub

    ''' <summary>
    ''' The resource this setting belongs to.
    ''' </summary>
    Public ReadOnly Property Root As SettingResource
        Get
            Return _root
        End Get
    End Property

    Public Property Value As String
        Get
            If _settingElement.IsEmpty Then
                Return Nothing
            End If
            Return _settingElement.Value
        End Get
        Set(ByVal value As String)
            If value Is Nothing Then
                _settingElement.RemoveNodes()
            Else
                _settingElement.Value = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' A missing or empty value gives defaultValue. Other text is converted with the invariant
    ''' culture and throws when it does not convert to T.
    ''' </summary>
    Public Function GetValue(Of T)(ByVal defaultValue As T) As T
        Dim text As String = Me.Value
        If String.IsNullOrEmpty(text) Then
            Return defaultValue
        End If
        Return CType(Convert.ChangeType(text, GetType(T), CultureInfo.InvariantCulture), T)
    End Function

End Class
