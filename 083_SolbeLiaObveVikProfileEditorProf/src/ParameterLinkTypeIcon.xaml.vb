Partial Public Class ParameterLinkTypeIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Uses its own 16x16 image file with no transform applied to it.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
