' Grid view for CreateNewOrSearchPresenterBase, matched by its Represents attribute.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Interfaces.Application.Represents(GetType(CreateNewOrSearchPresenterBase))>
Public Class CreateNewOrSearchPresenterView
    Inherits Grid
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' The presenter becomes the DataContext, so every binding inside this Grid resolves
            ' against it.
            Me.DataContext = value
        End Set
    End Property
End Class
