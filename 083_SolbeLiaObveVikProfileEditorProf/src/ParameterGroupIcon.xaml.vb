Partial Public Class ParameterGroupIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 23x17 image is larger than the 16x16 control and shifted left 0.75.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
