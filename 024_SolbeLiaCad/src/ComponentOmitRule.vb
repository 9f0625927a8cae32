''' <summary>
''' Base for rules that decide, per component, whether that component is omitted.
''' </summary>
Public MustInherit Class ComponentOmitRule

    Public MustOverride Function Omit(ByVal component As Component) As Boolean

End Class
