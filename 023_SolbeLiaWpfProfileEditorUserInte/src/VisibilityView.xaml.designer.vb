Partial Public Class VisibilityView
    
    '''<summary>
    '''AlwaysVisibleRadioButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents AlwaysVisibleRadioButton As Global.System.Windows.Controls.RadioButton
    
    '''<summary>
    '''VisibleOnRadioButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents VisibleOnRadioButton As Global.System.Windows.Controls.RadioButton
    
    '''<summary>
    '''CategoryStackPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents CategoryStackPanel As Global.System.Windows.Controls.StackPanel
End Class
