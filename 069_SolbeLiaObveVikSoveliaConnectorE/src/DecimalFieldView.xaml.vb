' Grid view that stores its SoveliaDecimalFieldPresenter as DataContext, letting XAML bindings
' read the presenter directly.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Interfaces.Application.Represents(GetType(SoveliaDecimalFieldPresenter))>
Public Class DecimalFieldView
    Inherits Grid
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Throws InvalidCastException if DataContext is something other than an IPresenter.
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
