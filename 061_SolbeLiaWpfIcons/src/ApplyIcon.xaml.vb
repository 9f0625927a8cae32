Partial Public Class ApplyIcon
    ''' <summary>
    ''' The named LayoutRoot field is set only once the markup has loaded.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()



    End Sub

End Class
