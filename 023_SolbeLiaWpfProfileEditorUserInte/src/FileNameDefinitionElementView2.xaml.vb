' Once loaded, the element view takes keyboard focus itself, but only if it is bound to a
' DefinitionElementPresenter marked editable.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Public Class FileNameDefinitionElementView2

  Private Sub ContentControl_Loaded(sender As Object, e As RoutedEventArgs)

    ' TryCast gives Nothing for an empty or differently typed DataContext, so the focus call is
    ' skipped.
    Dim presenter As DefinitionElementPresenter = TryCast(DataContext, DefinitionElementPresenter)
    If presenter IsNot Nothing AndAlso presenter.IsEditable Then
      Me.Focus()
    End If

  End Sub

End Class
