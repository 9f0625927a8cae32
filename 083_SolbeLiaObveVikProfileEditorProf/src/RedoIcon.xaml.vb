Partial Public Class RedoIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Shows ProfileIcons.png at 16x16 with a zero translation on both axes.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
