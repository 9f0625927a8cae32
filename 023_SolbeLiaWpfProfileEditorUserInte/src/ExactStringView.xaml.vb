Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ExactStringValidationEditorPresenter))>
Partial Public Class ExactStringView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting DataContext here also makes the presenter the inherited data context of
            ' every child element in the view.
            DataContext = value
        End Set
    End Property


End Class
