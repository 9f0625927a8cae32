' WPF user control that takes all its content from the matching XAML markup.
Imports System.Windows.Controls

Public Partial Class XMLFileIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
