Partial Public Class FancyGroupPanel
    
    '''<summary>
    '''FancyGroup name field.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Friend WithEvents FancyGroup As FancyGroupPanel
End Class
