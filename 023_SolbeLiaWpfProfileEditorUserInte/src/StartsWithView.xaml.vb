Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(StartsWithValidationEditorPresenter))>
Partial Public Class StartsWithView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Before a presenter is assigned, this yields the data context inherited from the
            ' containing element, if any.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property


End Class
