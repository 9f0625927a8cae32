' Holds the expression group section presenter as this preview's DataContext, which is the source
' for its bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ExpressionGroupSectionPresenter), "Preview")>
Public Class ExpressionGroupPreview
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            ' Replacing DataContext rebinds the whole control to the new presenter.
            DataContext = value
        End Set
    End Property
End Class
