' Stores the command button section presenter in the control's DataContext, so the control's
' bindings resolve against it.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(CommandButtonSectionPresenter), "Preview")>
Public Class CommandButtonPreview
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Returns Nothing while DataContext is unset, and the cast throws if DataContext holds
            ' anything that is not an IPresenter.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
