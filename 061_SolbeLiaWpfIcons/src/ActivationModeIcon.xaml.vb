Partial Public Class ActivationModeIcon
    ''' <summary>
    ''' LayoutRoot is Nothing until InitializeComponent returns; use it only after.
    ''' </summary>
    Public Sub New()
        'This call is required by the designer.
        Me.InitializeComponent()



    End Sub

End Class
