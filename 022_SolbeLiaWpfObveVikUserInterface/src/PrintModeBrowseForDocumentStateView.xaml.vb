' Code-behind tagged with PrintModeBrowseForDocumentStatePresenter, holding the presenter in
' DataContext so that the XAML bindings resolve against it.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(PrintModeBrowseForDocumentStatePresenter))>
Public Partial Class PrintModeBrowseForDocumentStateView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(ByVal value As IPresenter)
      DataContext = value
    End Set
  End Property

  Public Sub New()
    InitializeComponent()
  End Sub

End Class
