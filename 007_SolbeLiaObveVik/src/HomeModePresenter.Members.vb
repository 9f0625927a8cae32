Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application

Namespace SolbeLia.ObveVik

    Partial Public Class HomeModePresenter

        Private ReadOnly _homeMode As HomeMode
        Private ReadOnly _availableModes As New List(Of AvailableModePresenter)

        Friend Sub New(homeMode As HomeMode)
            MyBase.New(homeMode)
            _homeMode = homeMode
            UpdateAvailableModes()
        End Sub

        Public ReadOnly Property HomeMode As HomeMode
            Get
                Return _homeMode
            End Get
        End Property

        ''' <summary>
        ''' The modes the user can switch to from the home mode, the home mode itself left out.
        ''' </summary>
        Public ReadOnly Property AvailableModes As IEnumerable(Of IAvailableModePresenter) Implements IHomeModePresenter.AvailableModes
            Get
                Return _availableModes.ToArray()
            End Get
        End Property

        Public ReadOnly Property Header As String Implements IHomeModePresenter.Header
            Get
                Return Me.GetType().ToString()
            End Get
        End Property

        Friend Sub UpdateAvailableModes()
            _availableModes.Clear()
            For Each descriptor In _homeMode.Application.AvailableModes
                If descriptor.Key.Equals(_homeMode.Key) Then Continue For
                _availableModes.Add(New AvailableModePresenter(_homeMode.Application, descriptor))
            Next
            OnPropertyChanged(New PropertyChangedEventArgs("AvailableModes"))
        End Sub

        Friend Sub UpdateFavouriteProfiles()
            OnPropertyChanged(New PropertyChangedEventArgs("FavouriteProfiles"))
        End Sub

        ''' <summary>
        ''' Refreshes what depends on the active document and the licence.
        ''' </summary>
        Friend Sub UpdateState()
            OnPropertyChanged(New PropertyChangedEventArgs(String.Empty))
        End Sub

        Friend Sub OnProfileLoaded()
            UpdateAvailableModes()
            UpdateFavouriteProfiles()
        End Sub

    End Class

End Namespace
