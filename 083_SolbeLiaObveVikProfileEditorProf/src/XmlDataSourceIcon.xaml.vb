' WPF user control whose constructor only loads the visual tree defined in XAML.
Imports System.Windows.Controls

Partial Public Class XmlDataSourceIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub
End Class
