' Code-behind for a view whose presenter lives in DataContext. Clicking the add button opens the
' context menu and applies an effect from the resources, and closing the menu removes that effect
' again.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.CreateNewDefinitionElementPresenter))>
<Theme("Light")>
<Theme("Dark")>
Public Class CreateNewDefinitionElementView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub ContextMenu_Closed(sender As Object, e As RoutedEventArgs)
        ' Closing clears the placement target and effect that Button_Click set, so the highlight
        ' lasts only while the menu is open.
        CType(sender, ContextMenu).PlacementTarget = Nothing
        Me.AddButton.Effect = Nothing
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ContextMenu.PlacementTarget = Me
        ContextMenu.IsOpen = True
        AddButton.Effect = CType(Me.Resources("AddButtonEffect"), System.Windows.Media.Effects.Effect)
    End Sub
End Class
