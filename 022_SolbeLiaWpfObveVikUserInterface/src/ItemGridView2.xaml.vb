' Item grid view that holds its presenter as its DataContext and applies the theme on Loaded.
' Outside the designer, it keeps a TableViewTab usage object alive for as long as the view is
' visible.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application


<RepresentsAttribute(GetType(SolbeLia.ObveVik.ItemGridPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Partial Public Class ItemGridView2
    Implements IView

    ''' <summary>
    ''' Set only while the view is visible, and disposed and cleared when the view is hidden.
    ''' </summary>
    Private _state As IDisposable

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged

        ' Sets the state of the application
        If Not DesignerProperties.GetIsInDesignMode(Me) Then

            If Me.IsVisible Then

                ' IsVisibleChanged alternates between true and false, so each object created here
                ' is disposed on the following hide.
                _state = New SolbeLia.ObveVik.UsageProxy.ObveVik6.TableViewTab()

            Else
                If _state IsNot Nothing Then
                    _state.Dispose()
                    _state = Nothing
                End If
            End If

        End If

    End Sub

    Private Sub ItemGridView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ThemeHelper.ApplyThemeTo(Me)
    End Sub
End Class
