Partial Public Class Configurations
    
    '''<summary>
    '''ModelRadioButton name field.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ModelRadioButton As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''ConfigurationRadioButton name field.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ConfigurationRadioButton As System.Windows.Controls.RadioButton
    
    '''<summary>
    '''ConfigurationListBox name field.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents ConfigurationListBox As System.Windows.Controls.ListBox
End Class
