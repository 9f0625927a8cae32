' Content control for a file-name definition element that takes keyboard focus when loaded, if its
' DataContext is a DefinitionElementPresenter whose IsEditable is true.
Imports System.Windows
Imports SolbeLia.ProfileEditor

''' <summary>
''' Interaction logic for FileNameDefinitionElementView.xaml
''' </summary>
Partial Public Class FileNameDefinitionElementView
    Inherits System.Windows.Controls.ContentControl

    ''' <summary>
    ''' This runs only at Loaded, so later changes to IsEditable or DataContext do not move focus.
    ''' </summary>
    Private Sub ContentControl_Loaded(sender As Object, e As RoutedEventArgs)
        If TypeOf DataContext Is DefinitionElementPresenter Then
            Dim element As DefinitionElementPresenter = DataContext

            If element.IsEditable Then

                Me.Focus()

            End If
        End If
    End Sub
End Class
