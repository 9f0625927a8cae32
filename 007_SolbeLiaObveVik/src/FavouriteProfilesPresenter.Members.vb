Imports System.IO

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The favourite profiles of the home mode; LoadProfileAsync activates the selected one.
    ''' </summary>
    Partial Public Class FavouriteProfilesPresenter

        Private ReadOnly _mode As HomeMode
        Private _selectedProfile As FileInfo

        Public Sub New(mode As HomeMode)
            MyBase.New(mode)
            _mode = mode
        End Sub

        Public ReadOnly Property Mode As HomeMode
            Get
                Return _mode
            End Get
        End Property

        Public Property SelectedProfile As FileInfo
            Get
                Return _selectedProfile
            End Get
            Set(value As FileInfo)
                _selectedProfile = value
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(SelectedProfile)))
            End Set
        End Property

    End Class

End Namespace
