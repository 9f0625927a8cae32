Partial Public Class TableModeIcon
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()

    End Sub

End Class
