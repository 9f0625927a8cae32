Partial Public Class DimensionLinkView
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''ThisControl control.
    '''</summary>
    Friend WithEvents ThisControl As DimensionLinkView
    
End Class
