' WPF user control whose only code loads its visuals from XAML markup.
Imports System.Windows.Controls

Public Partial Class TextBoxIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
