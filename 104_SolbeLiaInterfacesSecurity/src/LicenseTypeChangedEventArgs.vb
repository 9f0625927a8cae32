''' <summary>
''' Holds the old and new LicenseType of one type change. Both values are set by the constructor and
''' can only be read afterwards, so no handler can change what later handlers see.
''' </summary>
Public Class LicenseTypeChangedEventArgs
    Inherits EventArgs

#Region "Methods"

    Public Sub New(ByVal oldValue As LicenseType, ByVal newValue As LicenseType)
        _oldValue = oldValue
        _newValue = newValue
    End Sub

#End Region

#Region "Properties"

    Private ReadOnly _oldValue As LicenseType

    Public ReadOnly Property OldValue() As LicenseType
        Get
            Return _oldValue
        End Get
    End Property

    Private ReadOnly _newValue As LicenseType

    Public ReadOnly Property NewValue() As LicenseType
        Get
            Return _newValue
        End Get
    End Property

#End Region

End Class
