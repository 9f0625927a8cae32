' View for a ProfileSectionPropertyPasswordEditorPresenter that keeps a PasswordBox in step with
' the presenter's Property.EncryptedExpression by hand, since PasswordBox.Password is not a
' bindable dependency property: it loads the value whenever DataContext changes and writes it back
' on every edit.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ProfileSectionPropertyPasswordEditorPresenter))>
Public Class PasswordValueEditorView
    Implements IView

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Setting Password here raises PasswordChanged, which writes the same value straight back to
    ''' the presenter.
    ''' </summary>
    Private Sub PasswordValueEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged

        If TypeOf Presenter Is ProfileSectionPropertyPasswordEditorPresenter Then

            Dim passwordPresenter As ProfileSectionPropertyPasswordEditorPresenter = Presenter

            PasswordBox.Password = passwordPresenter.Property.EncryptedExpression

        End If

    End Sub

    ''' <summary>
    ''' The presenter is read from DataContext on each change, so edits made while no password
    ''' presenter is bound are not stored anywhere.
    ''' </summary>
    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)

        If TypeOf Presenter Is ProfileSectionPropertyPasswordEditorPresenter Then

            Dim passwordPresenter As ProfileSectionPropertyPasswordEditorPresenter = Presenter

            passwordPresenter.Property.EncryptedExpression = PasswordBox.Password

        End If

    End Sub

End Class
