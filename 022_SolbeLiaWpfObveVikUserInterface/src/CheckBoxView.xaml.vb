' Code-behind for the view that the Represents attribute ties to CheckBoxPresenter. Its presenter
' is stored in and read from the DataContext, so the XAML bindings resolve against that presenter.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CheckBoxPresenter))>
Partial Public Class CheckBoxView
    Implements IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
