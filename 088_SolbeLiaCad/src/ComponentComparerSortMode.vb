''' <summary>
''' Two sort modes: Normal (0) and PreserveAssemblyHierarchy (1).
''' </summary>
Public Enum ComponentComparerSortMode
    Normal = 0
    PreserveAssemblyHierarchy

End Enum
