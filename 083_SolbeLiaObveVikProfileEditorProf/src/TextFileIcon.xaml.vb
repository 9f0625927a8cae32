Partial Public Class TextFileIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' A 15x15 grid sits inside the 16x16 control, with half-pixel margins on the left and
    ''' bottom.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
