' WPF user control built entirely from XAML markup through InitializeComponent in the constructor.
Imports System.Windows.Controls

Public Partial Class XmlNumberGeneratorIcon
    Inherits UserControl

    Public Sub New()
        InitializeComponent()
    End Sub

End Class
