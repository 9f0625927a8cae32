' Grid view for SoveliaTextAreaFieldPresenter, matched by its Represents attribute.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Interfaces.Application.Represents(GetType(SoveliaTextAreaFieldPresenter))>
Public Class TextAreaFieldView
    Inherits Grid
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' An empty DataContext yields Nothing; any non-IPresenter object makes this cast
            ' throw.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
