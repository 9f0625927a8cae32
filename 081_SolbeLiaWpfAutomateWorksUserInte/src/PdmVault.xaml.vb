Partial Public Class PdmVaultEditor

    ''' <summary>
    ''' Never sets DataContext, so it inherits one from its containing element.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
