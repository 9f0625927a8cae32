Partial Public Class LegacyNumberGeneratorIcon
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' The 67x32 image is moved up 16 units inside a 16x16 control.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
