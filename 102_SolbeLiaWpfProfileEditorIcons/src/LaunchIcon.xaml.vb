Imports System.Windows.Controls

Partial Public Class LaunchIcon
	Inherits Grid

#Region " Public Methods "

    ''' <summary>
    ''' The markup's x:Class must keep matching this namespace and class name.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
