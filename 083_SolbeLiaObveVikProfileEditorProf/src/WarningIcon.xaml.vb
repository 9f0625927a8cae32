' WPF user control; the constructor's InitializeComponent call builds its content from XAML.
Imports System.Windows.Controls

Public Partial Class WarningIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
