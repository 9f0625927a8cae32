Partial Public Class DimensionSelectorView
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''ThisControl control.
    '''</summary>
    Friend WithEvents ThisControl As DimensionSelectorView
    
    '''<summary>
    '''DimensionBorder control.
    '''</summary>
    Friend WithEvents DimensionBorder As Global.System.Windows.Controls.Border
    
    '''<summary>
    '''ClearMenuItem control.
    '''</summary>
    Friend WithEvents ClearMenuItem As Global.System.Windows.Controls.MenuItem
    
End Class
