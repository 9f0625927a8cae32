' A second diagnostics view for the same presenter type, declared for the Light and Dark themes;
' the presenter lives in DataContext, and list items may not scroll themselves into view.
Imports System.Windows

<Interfaces.Application.Represents(GetType(SolbeLia.Library.Application.DiagnosticsViewPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Public Class DiagnosticsView2
    Implements Interfaces.Application.IView


    Public Sub New()
        MyBase.New ' Diese Anrufe ist Designer erforderlich.
        Me.InitializeComponent()

    End Sub

    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            ' TryCast gives Nothing if DataContext holds something other than an IPresenter, such
            ' as a value inherited from a parent.
            Return TryCast(Me.DataContext, Interfaces.Application.IPresenter)
        End Get
        Set(value As Interfaces.Application.IPresenter)
            Me.DataContext = value
        End Set
    End Property


    Private Sub MenuItem_Click(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub MenuItem_Click_1(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub MenuItem_Click_2(sender As Object, e As RoutedEventArgs)

    End Sub

    Private Sub ListBoxItem_RequestBringIntoView(sender As Object, e As RequestBringIntoViewEventArgs)
        ' Stops the enclosing ScrollViewer from jumping when an item is focused or selected.
        e.Handled = True
    End Sub
End Class
