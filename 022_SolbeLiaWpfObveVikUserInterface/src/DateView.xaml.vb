' Code-behind for a date view that keeps its presenter in the DataContext and adds a bindable
' IsCalendarOpen flag, which a left-button release on the text box toggles.
Imports System.Windows
Imports System.Windows.Controls.Primitives
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for DateView.xaml
''' </summary>
<Represents(GetType(DatePresenter))>
Public Class DateView
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(ByVal value As IPresenter)
            DataContext = value
        End Set
    End Property

    Public Property IsCalendarOpen As Boolean
        Get
            Return GetValue(IsCalendarOpenProperty)
        End Get
        Set(value As Boolean)
            SetValue(IsCalendarOpenProperty, value)
        End Set
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Registered without metadata, so the flag starts as False and has no change callback.
    ''' </summary>
    Public Shared IsCalendarOpenProperty As DependencyProperty = DependencyProperty.Register("IsCalendarOpen", GetType(Boolean), GetType(DateView))

    Private Sub PART_TextBox_PreviewMouseLeftButtonUp_1(sender As Object, e As Input.MouseButtonEventArgs)
        ' Each release flips the flag, so successive clicks alternate between True and False.
        IsCalendarOpen = Not IsCalendarOpen
    End Sub
End Class
