Partial Public Class OptionsModeView
    Inherits System.Windows.Controls.UserControl
    
    '''<summary>
    '''ShowShowIncludeDrawingDialogOnSaveAsCheckBox control.
    '''</summary>
    Friend WithEvents ShowShowIncludeDrawingDialogOnSaveAsCheckBox As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''ShowListSynchronizationFailedMessage control.
    '''</summary>
    Friend WithEvents ShowListSynchronizationFailedMessage As System.Windows.Controls.CheckBox
    
    '''<summary>
    '''SynchronizeListsAs32BitApplication control.
    '''</summary>
    Friend WithEvents SynchronizeListsAs32BitApplication As System.Windows.Controls.CheckBox
    
End Class
