' WPF view whose Presenter is stored as DataContext for its bindings; unlike the other views here,
' it carries no Represents attribute.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Common.WPF
Imports SolbeLia.Library.Common.User.WpfHelpers
Imports SolbeLia.ProfileEditor

Partial Public Class ListView


    Implements IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements IView.Presenter

        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

End Class
