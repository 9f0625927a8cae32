Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for UserSelectorVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(UserSelectorVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class UserSelectorVariableTypeView2
    Implements Interfaces.Application.IView

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' Until a presenter is assigned here, this returns whatever DataContext the parent
            ' element supplies, not Nothing.
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            ' Every binding in this view re-resolves against the newly assigned presenter.
            DataContext = value
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
