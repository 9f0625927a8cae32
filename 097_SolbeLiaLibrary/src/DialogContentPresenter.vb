Namespace Application

    ''' <summary>
    ''' Content of a dialog: the header the dialog shows and the dialog itself, which the content
    ''' closes when its commands are done.
    ''' </summary>
    Public MustInherit Class DialogContentPresenter
        Inherits PresenterBase

        Protected Sub New(serviceContainer As Interfaces.Application.IServiceContainer)
            MyBase.New(serviceContainer)
        End Sub

        Public Overridable ReadOnly Property Header As String
            Get
                Return String.Empty
            End Get
        End Property

        ''' <summary>
        ''' The dialog showing the content; set by the dialog when it opens.
        ''' </summary>
        Public Property Dialog As IDialogHost

    End Class

    ''' <summary>
    ''' A dialog that shows a DialogContentPresenter.
    ''' </summary>
    Public Interface IDialogHost
        Sub Close()
    End Interface

End Namespace
