' Code-behind for the view of a CreateNewDefinitionElementPresenter, held as DataContext; the add
' button opens the control's own context menu and keeps the AddButtonEffect resource on itself
' until ContextMenu_Closed clears it.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Media.Effects
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(CreateNewDefinitionElementPresenter))>
Public Class CreateNewDefinitionElementView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub ContextMenu_Closed(sender As Object, e As RoutedEventArgs)
        CType(sender, ContextMenu).PlacementTarget = Nothing
        AddButton.Effect = Nothing
    End Sub

    Private Sub Button_Click(sender As Object, e As RoutedEventArgs)
        ' The menu is anchored to this control when opened, and ContextMenu_Closed sets the anchor
        ' back to Nothing.
        Me.ContextMenu.PlacementTarget = Me
        'Reset the Open state since above just sets the PlacementTarget
        Me.ContextMenu.IsOpen = True
        AddButton.Effect = CType(Resources("AddButtonEffect"), Effect)
    End Sub

End Class
