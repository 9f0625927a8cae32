''' <summary>
''' Interaction logic for DiagnosticsWindow.xaml
''' </summary>
Partial Public Class DiagnosticsWindow
    Inherits System.Windows.Window

    ''' <summary>
    ''' All content comes from the XAML; no extra setup is done here.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
