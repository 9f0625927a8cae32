Partial Public Class QueryIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 21-pixel-wide control holds a 16x16 image nudged 0.5 units on each axis.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
