Imports SolbeLia.Interfaces.Application

<Theme("Light")>
<Theme("Dark")>
Partial Public Class DocumentManagerModeView2

    ''' <summary>
    ''' Unlike the other views, this has no Represents attribute and no Presenter.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
    End Sub

End Class
