' Lists vertical text alignment options for label variables; each PropertyText attribute gives the
' text shown.
Namespace SolbeLia.ObveVik
Public Enum LabelVariableVerticalTextAlignmentOption
    ''' <summary>
    ''' AutoCAD options
    ''' </summary>
    <PropertyText("Top")>
    Top
    <PropertyText("Middle")>
    Middle
    <PropertyText("Baseline")>
    Baseline
    <PropertyText("Bottom")>
    Bottom

End Enum
End Namespace
