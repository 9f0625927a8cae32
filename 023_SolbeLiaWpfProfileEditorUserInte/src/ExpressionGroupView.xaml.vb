' Binds this editor view to its expression group section editor presenter by storing that
' presenter in DataContext.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ExpressionGroupSectionEditorPresenter))>
Public Class ExpressionGroupView
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Reads the presenter back from DataContext rather than keeping it in a separate
            ' field.
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
