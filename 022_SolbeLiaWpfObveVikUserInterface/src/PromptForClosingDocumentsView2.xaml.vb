' Code-behind for PromptForClosingDocumentsView2, tagged for the nested
' PromptForClosingDocumentsPresenter and for the Light and Dark themes, keeping the presenter in
' DataContext.
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(PrintModeProcessStatePresenter.PromptForClosingDocumentsPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Partial Class PromptForClosingDocumentsView2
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

  ''' <summary>
  ''' ThemeHelper.ApplyThemeTo runs on each Loaded, which WPF raises again whenever the view is
  ''' reattached to the tree.
  ''' </summary>
  Private Sub PromptForClosingDocumentsView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
    ThemeHelper.ApplyThemeTo(Me)
  End Sub

End Class
