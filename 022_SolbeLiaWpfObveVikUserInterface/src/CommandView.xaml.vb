' Code-behind for a command view whose only logic exposes its presenter through DataContext, so
' the markup's bindings resolve against the command presenter.
<SolbeLia.Interfaces.Application.Represents(GetType(SolbeLia.Interfaces.Application.ICommandPresenter))>
Public Partial Class CommandView
    Implements SolbeLia.Interfaces.Application.IView

#Region "Constructors"

    ''' <summary>
    ''' Initialises a new instance of the CommandView class.
    ''' </summary>
    Public Sub New()


        Me.InitializeComponent()
    End Sub

#End Region

#Region "IView Interface Implementation"

#Region "Properties"

    Public Property Presenter As SolbeLia.Interfaces.Application.IPresenter Implements SolbeLia.Interfaces.Application.IView.Presenter
        Get
            ' DataContext is returned without a cast, so it is expected to hold an IPresenter or
            ' Nothing.
            Return Me.DataContext
        End Get
        Set(value As SolbeLia.Interfaces.Application.IPresenter)

            Me.DataContext = value
        End Set
    End Property

#End Region


#End Region

End Class
