' Lists horizontal text alignment options for label variables, each with display text from its
' PropertyText attribute.
Namespace SolbeLia.ObveVik
Public Enum LabelVariableHorizontalTextAlignmentOption
    ''' <summary>
    ''' AutoCAD options
    ''' </summary>
    <PropertyText("Left")>
    Left
    <PropertyText("Center")>
    Center
    <PropertyText("Right")>
    Right
    ''' <summary>
    ''' SolidWorks options
    ''' </summary>
    <PropertyText("Auto")>
    Auto
    <PropertyText("Justified")>
    Justified
    ''' <summary>
    ''' The display text has a space where the member name has none, so FarLeft shows as "Far Left".
    ''' </summary>
    <PropertyText("Far Left")>
    FarLeft
    <PropertyText("Far Right")>
    FarRight

End Enum
End Namespace
