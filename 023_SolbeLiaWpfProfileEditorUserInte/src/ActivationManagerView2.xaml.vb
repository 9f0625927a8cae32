' Lets the user pick where a license comes from with three radio buttons, kept in step with the
' presenter's Source value. The presenter is held as the control's DataContext; when it changes,
' the matching button is checked, and each button's Checked handler writes its source back to the
' presenter.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IActivationManagerPresenter))> _
<ThemeAttribute("Light")> _
<ThemeAttribute("Dark")> _
Partial Public Class ActivationManagerView2
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' Gives Nothing when the DataContext is unset or is not an IPresenter.
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Protected Overrides Sub OnPropertyChanged(e As DependencyPropertyChangedEventArgs)
        MyBase.OnPropertyChanged(e)

        If e.Property Is FrameworkElement.DataContextProperty Then
            ' A cleared DataContext leaves the buttons as they were.
            If Presenter Is Nothing Then
                Return
            End If

            ' A source not listed here leaves every button unchanged.
            Select Case DirectCast(Presenter, IActivationManagerPresenter).Source
                Case LicenseSource.ActivationServer
                    ActivationServerRadioButton.IsChecked = True
                Case LicenseSource.LicenseManager
                    LicenseManagerRadioButton.IsChecked = True
                Case LicenseSource.LicenseFile
                    LicenseFileRadioButton.IsChecked = True
            End Select
        End If
    End Sub

    ''' <summary>
    ''' Needs a presenter that implements IActivationManagerPresenter; with none set, setting Source
    ''' throws.
    ''' </summary>
    Private Sub ActivationServerRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        DirectCast(Presenter, IActivationManagerPresenter).Source = LicenseSource.ActivationServer
    End Sub

    Private Sub LicenseManagerRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        DirectCast(Presenter, IActivationManagerPresenter).Source = LicenseSource.LicenseManager
    End Sub

    Private Sub LicenseFileRadioButton_Checked(sender As Object, e As RoutedEventArgs)
        DirectCast(Presenter, IActivationManagerPresenter).Source = LicenseSource.LicenseFile
    End Sub


End Class
