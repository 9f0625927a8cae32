Partial Public Class ParameterIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The control is 21x16, and its 9x15 image is offset left 1.125 and up 1.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
