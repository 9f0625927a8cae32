Imports System.Windows.Controls

Partial Public Class ListIcon16x16
    Inherits Grid

#Region " Public Methods "

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#End Region

End Class
