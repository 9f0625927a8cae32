' Code-behind for a themed date view whose data context doubles as its presenter. A left
' mouse-button release handler flips the bindable IsCalendarOpen flag.
Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Input
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

<Represents(GetType(DatePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class DateView2
    Implements IView
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

    Public Property IsCalendarOpen As Boolean
        Get
            Return GetValue(IsCalendarOpenProperty)
        End Get
        Set(ByVal value As Boolean)
            Call SetValue(IsCalendarOpenProperty, value)
        End Set
    End Property

    ''' <summary>
    ''' Registered without metadata, so it starts as False and has no change callback; as a
    ''' dependency property, bindings can observe it.
    ''' </summary>
    Public Shared IsCalendarOpenProperty As DependencyProperty = DependencyProperty.Register(
           "IsCalendarOpen",
           GetType(Boolean),
           GetType(DateView2))

    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private Sub PART_TextBox_PreviewMouseLeftButtonUp_1(sender As Object, e As MouseButtonEventArgs)
        ' Each release toggles, so a second release closes what the first one opened.
        IsCalendarOpen = Not IsCalendarOpen
    End Sub
End Class
