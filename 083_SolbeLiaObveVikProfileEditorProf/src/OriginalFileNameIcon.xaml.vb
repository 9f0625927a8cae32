Partial Public Class OriginalFileNameIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 3*:12* rows give 3.2 pixels above and 12.8 for the text-file image.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
