Partial Public Class FileNameDefinitionIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 3*:12* rows split the 16-pixel height into 3.2 and 12.8.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
