' Stand-in for the SOLIDWORKS Document Manager interop (SolidWorks.Interop.swdocumentmgr): its enumerations.
' Names and values as the Document Manager API documents them, limited to the enumerations the project names.
' swDmDocumentUnitsIntegerValue_e is read by reflection (049 SettingNames), so it carries all its members.

Namespace SolidWorks.Interop.swdocumentmgr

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

    Public Enum SwDmMassPropError
        swDmMassPropErrorNone = 0
        swDmMassPropErrorFail = 1
        swDmMassPropErrorNotSupported = 2
    End Enum

    Public Enum SwDmPreviewError
        swDmPreviewErrorNone = 0
        swDmPreviewErrorNoPreview = 1
        swDmPreviewErrorFail = 2
    End Enum

    Public Enum SwDmXmlDataError
        swDmXmlDataErrorNone = 0
        swDmXmlDataErrorFail = 1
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

    Public Enum SwDMConfigurationError
        swDMConfigurationError_None = 0
        swDMConfigurationError_NameNotFound = 1
    End Enum

    Public Enum swDmBOMPartNumberSource
        swDmBOMPartNumber_ConfigurationName = 1
        swDmBOMPartNumber_DocumentName = 2
        swDmBOMPartNumber_ParentName = 3
        swDmBOMPartNumber_UserSpecified = 4
    End Enum

    Public Enum swDmShowChildComponentsInBOMResult
        swDmShowChildComponentsInBOM_FALSE = 0
        swDmShowChildComponentsInBOM_TRUE = 1
        swDmShowChildComponentsInBOM_Promote = 2
    End Enum

    Public Enum swDmExcludeFromBOMResult
        swDmExcludeFromBOM_FALSE = 0
        swDmExcludeFromBOM_TRUE = 1
    End Enum

    Public Enum swDMCutListType_e
        swDMCutListType_SolidBody = 0
        swDMCutListType_Sheetmetal = 1
        swDMCutListType_Weldment = 2
    End Enum

    Public Enum swDMCutListExclusionStatus_e
        swDMCutListStatus_Included = 0
        swDMCutListStatus_Excluded = 1
    End Enum

    Public Enum swDmDocumentUnitsIntegerValue_e
        swDmUnitsLinear = 0
        swDmUnitsLinearDecimalDisplay = 1
        swDmUnitsLinearDecimalPlaces = 2
        swDmUnitsLinearFractionDenominator = 3
        swDmUnitsLinearFeetAndInchesFormat = 4
        swDmUnitsAngular = 5
        swDmUnitsAngularDecimalPlaces = 6
        swDmUnitsDualLinear = 7
        swDmUnitsDualLinearDecimalDisplay = 8
        swDmUnitsDualLinearDecimalPlaces = 9
        swDmUnitsDualLinearFractionDenominator = 10
        swDmUnitsMassPropLength = 11
        swDmUnitsMassPropDecimalPlaces = 12
        swDmUnitsMassPropMass = 13
        swDmUnitsMassPropVolume = 14
        swDmUnitSystem = 15
    End Enum

End Namespace
