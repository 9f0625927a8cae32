Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(IsMatchValidationEditorPresenter))>
Partial Public Class IsMatchView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Any DataContext other than an IPresenter or Nothing makes this implicit
            ' conversion throw when read.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property


End Class
