Imports System.Windows

''' <summary>
''' Interaction logic for LogWindow.xaml
''' </summary>
Partial Public Class LogWindow
    Inherits System.Windows.Window

    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

    ''' <summary>
    ''' DataContext must be a TraceListener; otherwise the cast or the Flush call throws.
    ''' </summary>
    Private Sub MenuItem_Click_1(sender As Object, e As RoutedEventArgs)
        CType(DataContext, System.Diagnostics.TraceListener).Flush()
    End Sub

End Class
