''' <summary>
''' An unset DrawingSearchOption variable or field holds zero, which is ExactFileName, so keep
''' that member at zero.
''' </summary>
Public Enum DrawingSearchOption
    ExactFileName = 0
    StartWithFileName = 1     'for instance 102409 returns items whose file name start with 102409, like 102409B-Frame
    References = 2            'Returns file names of all XREF's of specified file
End Enum

Public Interface IFileGetSpecification
    Property DisableRefresh As Boolean
    Property ForPreview As Boolean
    Property MakeReadOnly As Boolean

    Property Refs As Boolean
    Property RefsOnlyMissing As Boolean
    Property RefsOverwriteLocked As Boolean
    Property RefsLatestVersion As Boolean
End Interface
