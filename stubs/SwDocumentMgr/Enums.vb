' Stand-in for the older SOLIDWORKS Document Manager interop (SwDocumentMgr): its enumerations.
' Names and values as documented; SwDmDocumentSaveError carries both success names the project's code uses.

Namespace SwDocumentMgr

    Public Enum SwDmDocumentType
        swDmDocumentUnknown = 0
        swDmDocumentPart = 1
        swDmDocumentAssembly = 2
        swDmDocumentDrawing = 3
    End Enum

    Public Enum SwDmDocumentOpenError
        swDmDocumentOpenErrorNone = 0
        swDmDocumentOpenErrorFail = 1
        swDmDocumentOpenErrorNonSW = 2
        swDmDocumentOpenErrorFileNotFound = 3
        swDmDocumentOpenErrorFileReadOnly = 4
        swDmDocumentOpenErrorNoLicense = 5
        swDmDocumentOpenErrorFutureVersion = 6
    End Enum

    Public Enum SwDmDocumentSaveError
        swDmDocumentSaveErrorSuccess = 0
        SwDmDocumentSaveNoError = 0
        swDmDocumentSaveErrorFail = 1
        swDmDocumentSaveErrorReadOnly = 2
    End Enum

    Public Enum SwDmCustomInfoType
        swDmCustomInfoUnknown = 0
        swDmCustomInfoNumber = 3
        swDmCustomInfoDouble = 5
        swDmCustomInfoYesOrNo = 11
        swDmCustomInfoText = 30
        swDmCustomInfoDate = 64
    End Enum

    Public Enum SwDmTableType
        swDmTableTypeBOM = 0
        swDmTableTypeRevision = 1
        swDmTableTypeGeneral = 2
    End Enum

    Public Enum SwDmTableHeaderStyle
        swDmTableHeaderStyleTop = 0
        swDmTableHeaderStyleBottom = 1
    End Enum

    Public Enum SwDmColumnType
        swDmColumnTypeDate = 0
        swDmColumnTypeDescription = 1
        swDmColumnTypeRevision = 2
        swDmColumnTypeUser = 3
    End Enum

End Namespace
