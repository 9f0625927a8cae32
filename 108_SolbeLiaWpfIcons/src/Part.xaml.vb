Imports System.Windows.Controls

Partial Public Class Part
    Inherits Grid
    ''' <summary>
    ''' Loads the paired markup; base type must match its Grid root element.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
