' Keeps a password box in step with a password-editor presenter's property: when the data context
' becomes such a presenter, the box is filled from the property's EncryptedExpression, and every
' later edit in the box is written back to it. The Presenter property is a typed view of the
' DataContext, so both handlers read the presenter through it.
Imports System.Windows
Imports SolbeLia.ProfileEditor
Imports SolbeLia.Interfaces.Application
Imports System.Windows.Controls

<SolbeLia.Interfaces.Application.Theme("Light")>
<SolbeLia.Interfaces.Application.Theme("Dark")>
<SolbeLia.Interfaces.Application.Represents(GetType(ProfileSectionPropertyPasswordEditorPresenter))>
Public Class PasswordValueEditorView2
    Implements SolbeLia.Interfaces.Application.IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' A null DataContext returns Nothing, but a non-null object that is not an IPresenter
            ' makes CType throw.
            Return CType(DataContext, IPresenter)
        End Get
        Set
            DataContext = Value
        End Set
    End Property

    Sub New()
        InitializeComponent()
    End Sub

    Private Sub PasswordValueEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Any other presenter type, or a cleared context, gives Nothing here and leaves the box's
        ' text as it was.
        Dim prop = TryCast(Presenter, ProfileSectionPropertyPasswordEditorPresenter)
        If prop IsNot Nothing Then
            PasswordBox.Password = prop.Property.EncryptedExpression
        End If
    End Sub

    Private Sub PasswordBox_PasswordChanged(sender As Object, e As RoutedEventArgs)
        Dim prop = TryCast(Presenter, ProfileSectionPropertyPasswordEditorPresenter)
        If prop IsNot Nothing Then
            prop.Property.EncryptedExpression = PasswordBox.Password
        End If
    End Sub
End Class
