' View for a SeparatorPresenter held as DataContext; once loaded, it puts keyboard focus into
' EditingTextBox if the bound element is editable.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor


<Represents(GetType(SeparatorPresenter))>
Public Class FileNameDefinitionSeparatorView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' The TypeOf check guards the cast, so Nothing or any other DataContext skips focusing. Focus
    ''' goes to the text box, not the control.
    ''' </summary>
    Private Sub UserControl_Loaded(sender As Object, e As RoutedEventArgs)
        If TypeOf DataContext Is DefinitionElementPresenter Then
            Dim element As DefinitionElementPresenter = DataContext

            If element.IsEditable Then

                EditingTextBox.Focus()

            End If
        End If
    End Sub

End Class
