Imports System.Windows.Controls

Partial Public Class KeyIcon16x16
	Inherits Grid

#Region " Public Methods "

    ''' <summary>
    ''' The XAML root is a Grid, so Inherits must stay Grid.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
