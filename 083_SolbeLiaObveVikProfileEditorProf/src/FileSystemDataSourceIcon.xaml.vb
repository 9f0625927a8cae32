Partial Public Class FileSystemDataSourceIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Without InitializeComponent the XAML image is never created and the control renders
    ''' empty.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
