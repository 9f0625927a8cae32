' View for a ProfileSectionPropertyEditorPresenter that builds its markup content in the
' constructor and keeps its presenter as DataContext, the default source for its bindings.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ProfileSectionPropertyEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class GenericPropertyValueEditorView2
  Implements IView

  Public Sub New()

    ' This call is required by the designer.
    InitializeComponent()

  End Sub


  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

End Class
