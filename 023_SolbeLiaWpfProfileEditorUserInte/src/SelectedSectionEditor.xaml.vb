Partial Public Class SelectedSectionEditor
    Inherits System.Windows.Controls.UserControl

    ''' <summary>
    ''' Unlike the editor views, this control implements no IView and holds no presenter.
    ''' </summary>
    Public Sub New()
        ' This call is required by the designer.
        InitializeComponent()
    End Sub

End Class
