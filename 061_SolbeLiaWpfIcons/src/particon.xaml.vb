Partial Public Class PartIcon
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()

    End Sub

End Class
