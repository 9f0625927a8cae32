' WPF user control whose constructor builds its content from the paired XAML markup.
Imports System.Windows.Controls

Public Partial Class OptionIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
