Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(EndsWithValidationEditorPresenter))>
Partial Public Class EndsWithView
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
            ' Replacing the presenter rebinds the whole view at once, because all bindings
            ' share this one DataContext.
            DataContext = value
        End Set
    End Property


End Class
