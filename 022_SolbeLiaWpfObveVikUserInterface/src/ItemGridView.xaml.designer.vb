Partial Public Class ItemGridView
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''TableViewGridView control.
    '''</summary>
    Friend WithEvents TableViewGridView As TableViewGridView
    
End Class
