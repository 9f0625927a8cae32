
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of CopyActivityHelper, ExportActivityHelper, OnApplyActivityHelper, OnCancelAcitivityHelper, OnCommandAcitivityHelper, OnSelectionChangedAcitivityHelper....
    ''' </summary>
    Public MustInherit Class ActivityHelper

    End Class

End Namespace
