' Keeps the Presenter in the WPF DataContext and clears the parts list's selection when focus
' really leaves the list.
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionLinkVariableTypeEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DimensionLinkVariableTypeView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region 'Properties

    Private Sub DimensionLinkPartsList_LostFocus(sender As Object, e As RoutedEventArgs)
        ' LostFocus also bubbles up from items inside the list, so the selection stays while focus
        ' remains within the list or the mouse is over DefinitionArea.
        If Not DefinitionArea.IsMouseOver AndAlso Not DimensionLinkPartsList.IsKeyboardFocusWithin Then
            DimensionLinkPartsList.SelectedItem = Nothing
        End If
    End Sub

End Class
