''' <summary>
''' Base of the presenters the Sovelia connector mode shows one at a time: login, create, search and
''' error. It has no profile user interface and no table view.
''' </summary>
Public MustInherit Class SoveliaConnectorModePresenter
    Inherits DocumentManagerModePresenter

    Private _message As String

    Protected Sub New(mode As SoveliaConnectorMode)
        MyBase.New(mode)
    End Sub

    Public Shadows ReadOnly Property Mode As SoveliaConnectorMode
        Get
            Return DirectCast(MyBase.Mode, SoveliaConnectorMode)
        End Get
    End Property

    ''' <summary>
    ''' What the last command reports to the user, or Nothing.
    ''' </summary>
    Public Property Message As String
        Get
            Return _message
        End Get
        Protected Set(value As String)
            _message = value
            OnPropertyChanged("Message")
        End Set
    End Property

    Public Overrides ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
        Get
            Return Nothing
        End Get
    End Property

    Protected Overrides Function CreateTableViewPresenter() As TableViewPresenter
        Return Nothing
    End Function

End Class
