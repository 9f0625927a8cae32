' Code-behind tagged with CopyModeTableViewPresenter that keeps its presenter as DataContext,
' making it the source for XAML bindings.
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(CopyModeTableViewPresenter))>
Public Partial Class CopyModeTableViewView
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
