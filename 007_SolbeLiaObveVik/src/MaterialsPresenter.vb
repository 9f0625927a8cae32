Imports System.ComponentModel

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Picks a material; the text typed in the material box narrows the list.
    ''' </summary>
    Public Class MaterialsPresenter
        Inherits SolbeLia.Library.PresenterBase

        Private _filter As String

        Public Sub New(serviceContainer As SolbeLia.Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

        Public Property Filter As String
            Get
                Return _filter
            End Get
            Set(value As String)
                If _filter = value Then Return
                _filter = value
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(Filter)))
            End Set
        End Property

    End Class

End Namespace
