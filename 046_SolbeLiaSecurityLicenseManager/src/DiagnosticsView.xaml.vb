Imports System.Windows

''' <summary>
''' Interaction logic for DiagnosticsView.xaml
''' </summary>
Partial Public Class DiagnosticsView

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' Handling this stops the list from scrolling by itself to an item that asks to be brought
    ''' into view, such as on selection.
    ''' </summary>
    Private Sub ListBoxItem_RequestBringIntoView(sender As Object, e As RequestBringIntoViewEventArgs)
        e.Handled = True
    End Sub
End Class
