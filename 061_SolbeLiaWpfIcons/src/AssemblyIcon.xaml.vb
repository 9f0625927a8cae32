Partial Public Class AssemblyIcon
    ''' <summary>
    ''' The root's x:Name field is assigned while InitializeComponent loads the markup.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()



    End Sub

End Class
