''' <summary>
''' Bit values pairing an action (Check 1, Uncheck 2) with a direction (Children 4, Parents 8);
''' CheckChildComponents is 1 Or 4, giving 5.
''' </summary>
Public Enum CheckChildComponentsProcessorMode
    Check = 1
    Uncheck = 2
    Children = 4
    Parents = 8
    ChildComponents = Children
    ParentComponents = Parents
    CheckChildComponents = Check Or Children
    CheckParentComponents = Check Or Parents
    UnCheckChildComponents = Uncheck Or Children
    UnCheckParentComponents = Uncheck Or Parents
End Enum
