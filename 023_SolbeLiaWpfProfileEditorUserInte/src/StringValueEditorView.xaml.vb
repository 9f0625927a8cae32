' View linked through the Represents attribute to ProfileSectionPropertyStringEditorPresenter; it
' stores its presenter only as DataContext for the XAML bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ProfileSectionPropertyStringEditorPresenter))>
Public Class StringValueEditorView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
