Imports System.Windows.Controls

Partial Public Class LicenseIcon16x16
	Inherits Grid

#Region " Public Methods "

    ''' <summary>
    ''' InitializeComponent loads the markup; it runs once per created instance.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
