' Holds a profile path and a flag marking it as relative to a vault root, raising PropertyChanged
' only when a setter gets a different value. SettingManager reads and writes it as XML, and
' AddinSettingsWrapper combines both values into the effective profile path.
Imports System.ComponentModel
Imports System.Runtime.CompilerServices

Public Class AddinSettings
    Implements INotifyPropertyChanged
    Private _profilePath As String
    Public Property ProfilePath As String
        Get
            Return _profilePath
        End Get
        Set(ByVal value As String)
            ' VB string equality treats Nothing and an empty string as equal, so switching between
            ' them raises no event.
            If _profilePath = value Then
                Return
            End If
            _profilePath = value
            OnPropertyChanged("ProfilePath")
        End Set
    End Property

    Private _isVaultProfile As Boolean
    Public Property IsVaultProfile As Boolean
        Get
            Return _isVaultProfile
        End Get
        Set(ByVal value As Boolean)
            If _isVaultProfile = value Then
                Return
            End If
            _isVaultProfile = value
            OnPropertyChanged("IsVaultProfile")
        End Set
    End Property

    Private Sub OnPropertyChanged(<CallerMemberName> Optional ByVal propertyName As String = "")
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(propertyName))
    End Sub

    Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

End Class
