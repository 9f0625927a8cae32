' Presents a separator element with its presenter in DataContext, and on load moves keyboard focus
' into EditingTextBox when that presenter is an editable DefinitionElementPresenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(SeparatorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class FileNameDefinitionSeparatorView2
  Implements IView

  Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(value As IPresenter)
      DataContext = value
    End Set
  End Property

  Private Sub UserControl_Loaded(sender As Object, e As Windows.RoutedEventArgs)

    ' An empty or non-element DataContext yields Nothing here, and a read-only element is left
    ' unfocused, so focus stays where it was.
    Dim presenter As DefinitionElementPresenter = TryCast(DataContext, DefinitionElementPresenter)
    If presenter IsNot Nothing AndAlso presenter.IsEditable Then
      EditingTextBox.Focus()
    End If

  End Sub
End Class
