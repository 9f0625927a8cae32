// Stands in for SolidWorks.Interop.swconst (SolidWorks API constants): the enums the code names, with
// the members it names and the values the API documents. An enum of which the code names no member (it
// casts numbers to it, or lists its names) holds the members known here and may be empty.
namespace SolidWorks.Interop.swconst
{
    public enum swActivateDocError_e
    {
    }

    public enum swAddComponentConfigOptions_e
    {
        swAddComponentConfigOptions_CurrentSelectedConfig = 0,
        swAddComponentConfigOptions_NewConfigWithAllReferenceModels = 1,
        swAddComponentConfigOptions_NewConfigWithAsmStructure = 2,
    }

    public enum swAddMateError_e
    {
        swAddMateError_ErrorUknown = 0,
        swAddMateError_NoError = 1,
        swAddMateError_IncorrectMateType = 2,
        swAddMateError_IncorrectAlignment = 3,
        swAddMateError_IncorrectSelections = 4,
        swAddMateError_OverDefinedAssembly = 5,
    }

    public enum swAlignDimensionType_e
    {
        swAlignDimensionType_AutoArrange = 0,
        swAlignDimensionType_Collinear = 1,
        swAlignDimensionType_Parallel = 2,
    }

    public enum swAngleUnit_e
    {
        swDEGREES = 0,
        swDEG_MIN = 1,
        swDEG_MIN_SEC = 2,
        swRADIANS = 3,
    }

    public enum swAnnotationType_e
    {
        swCThread = 1,
        swDatumTag = 2,
        swDatumTargetSym = 3,
        swDisplayDimension = 4,
        swGTol = 5,
        swNote = 6,
        swSFSymbol = 7,
        swWeldSymbol = 8,
        swCustomSymbol = 9,
        swDowelSym = 10,
        swLeader = 11,
        swBlock = 12,
        swCenterMarkSym = 13,
        swTableAnnotation = 14,
        swCenterLine = 15,
        swDatumOrigin = 16,
        swWeldBeadSymbol = 17,
        swRevisionCloud = 18,
    }

    public enum swAreaHatchFillStyle_e
    {
    }

    public enum swArrowPlacement_e
    {
    }

    public enum swArrowStyle_e
    {
    }

    public enum swBalloonFit_e
    {
        swBF_Tightest = 0,
        swBF_1Char = 1,
        swBF_2Chars = 2,
        swBF_3Chars = 3,
        swBF_4Chars = 4,
        swBF_5Chars = 5,
        swBF_UserDef = 6,
    }

    public enum swBalloonLayoutType_e
    {
    }

    public enum swBalloonStyle_e
    {
        swBS_None = 0,
        swBS_Circular = 1,
        swBS_Triangle = 2,
        swBS_Hexagon = 3,
        swBS_Box = 4,
        swBS_Diamond = 5,
        swBS_SplitCirc = 6,
        swBS_Pentagon = 7,
        swBS_FlagPent = 8,
        swBS_FlagTriangle = 9,
        swBS_Underline = 10,
    }

    public enum swBalloonTextContent_e
    {
    }

    public enum swBendNoteStyle_e
    {
    }

    public enum swBendState_e
    {
        swBendStateNone = 0,
        swBendStateSharps = 1,
        swBendStateFlattened = 2,
        swBendStateFolded = 3,
    }

    public enum swBendTableTagStyle_e
    {
    }

    public enum swBOMConfigurationAnchorType_e
    {
        swBOMConfigurationAnchor_TopLeft = 1,
        swBOMConfigurationAnchor_TopRight = 2,
        swBOMConfigurationAnchor_BottomLeft = 3,
        swBOMConfigurationAnchor_BottomRight = 4,
    }

    public enum swBOMPartNumberSource_e
    {
        swBOMPartNumber_ConfigurationName = 1,
        swBOMPartNumber_DocumentName = 2,
        swBOMPartNumber_ParentName = 3,
        swBOMPartNumber_UserSpecified = 4,
    }

    public enum swBomType_e
    {
        swBomType_TopLevelOnly = 1,
        swBomType_PartsOnly = 2,
        swBomType_Indented = 3,
    }

    public enum swCenterLineMarkOrient_e
    {
    }

    public enum swChildComponentInBOMOption_e
    {
        swChildComponentInBOM_Show = 1,
        swChildComponentInBOM_Hide = 2,
        swChildComponentInBOM_Promote = 3,
        swChildComponentsDisplay = 1,
        swChildComponentsHide = 2,
        swChildComponentsPromote = 3,
    }

    public enum swCommandItemType_e
    {
        swMenuItem = 1,
        swToolbarItem = 2,
    }

    public enum swComponentSolvingOption_e
    {
        swComponentRigidSolving = 0,
        swComponentFlexibleSolving = 1,
    }

    public enum swComponentSuppressionState_e
    {
        swComponentSuppressed = 0,
        swComponentLightweight = 1,
        swComponentFullyResolved = 2,
        swComponentResolved = 3,
        swComponentFullyLightweight = 4,
        swComponentInternalIdMismatch = 5,
    }

    public enum swComponentVisibilityState_e
    {
        swComponentHidden = 0,
        swComponentVisible = 1,
    }

    public enum swCustomInfoAddResult_e
    {
        swCustomInfoAddResult_AddedOrChanged = 0,
        swCustomInfoAddResult_GenericFail = 1,
        swCustomInfoAddResult_MismatchAgainstExistingType = 2,
        swCustomInfoAddResult_MismatchAgainstSpecifiedType = 3,
    }

    public enum swCustomInfoGetResult_e
    {
        swCustomInfoGetResult_CachedValue = 0,
        swCustomInfoGetResult_NotPresent = 1,
        swCustomInfoGetResult_ResolvedValue = 2,
    }

    public enum swCustomInfoType_e
    {
        swCustomInfoUnknown = 0,
        swCustomInfoNumber = 3,
        swCustomInfoDouble = 5,
        swCustomInfoYesOrNo = 11,
        swCustomInfoText = 30,
        swCustomInfoDate = 64,
    }

    public enum swCustomPropertyAddOption_e
    {
        swCustomPropertyOnlyIfNew = 0,
        swCustomPropertyDeleteAndAdd = 1,
        swCustomPropertyReplaceValue = 2,
    }

    public enum swCutListType_e
    {
        swSolidbodyCutList = 0,
        swWeldmentCutlist = 1,
        swSheetmetalCutlist = 2,
    }

    public enum swDatumDisplayType_e
    {
    }

    public enum swDatumGbLeaderStyle_e
    {
    }

    public enum swDeleteSelectionOptions_e
    {
        swDelete_Absorbed = 1,
        swDelete_Children = 2,
        swDelete_Advanced = 4,
    }

    public enum swDetailingChamferDimLeaderStyle_e
    {
    }

    public enum swDetailingChamferDimXStyle_e
    {
    }

    public enum swDetailingDimFractionScaleIndex_e
    {
    }

    public enum swDetailingDimFractionStyle_e
    {
    }

    public enum swDetailingDimXpertChamferInstanceStyle_e
    {
    }

    public enum swDetailingDimXpertChamferStyle_e
    {
    }

    public enum swDetailingDimXpertFilletInstanceStyle_e
    {
    }

    public enum swDetailingDimXpertSlotStyle_e
    {
    }

    public enum swDetailingDualDimPosition_e
    {
    }

    public enum swDetailingForeshortenedDiameterStyle_e
    {
    }

    public enum swDetailingHalfSectionArrow_e
    {
    }

    public enum swDetailingLeadingZero_e
    {
    }

    public enum swDetailingLinearForeshortened_e
    {
    }

    public enum swDetailingSectionViewLineStyle_e
    {
    }

    public enum swDetailingStandard_e
    {
    }

    public enum swDetailingViewLabelsDelimiter_e
    {
    }

    public enum swDetailingViewLabelsLabel_e
    {
    }

    public enum swDetailingViewLabelsName_e
    {
    }

    public enum swDetailingViewLabelsScale_e
    {
    }

    public enum swDetailingViewRotation_e
    {
    }

    public enum swDetailingVirtualSharp_e
    {
    }

    public enum swDimensionArrowsSide_e
    {
    }

    public enum swDimensionParamType_e
    {
        swDimensionParamTypeUnknown = 0,
        swDimensionParamTypeDoubleLinear = 1,
        swDimensionParamTypeDoubleAngular = 2,
        swDimensionParamTypeInteger = 3,
    }

    public enum swDimensionPrecisionSettings_e
    {
    }

    public enum swDimXpertBlockPrecision_e
    {
    }

    public enum swDimXpertDisplayHoleDimensionType_e
    {
    }

    public enum swDimXpertGeneralTolClass_e
    {
    }

    public enum swDimXpertTolType_e
    {
    }

    public enum swDocumentTypes_e
    {
        swDocNONE = 0,
        swDocPART = 1,
        swDocASSEMBLY = 2,
        swDocDRAWING = 3,
        swDocSDM = 4,
        swDocLAYOUT = 5,
        swDocIMPORTED_PART = 6,
        swDocIMPORTED_ASSEMBLY = 7,
    }

    public enum swDrawingSheetsZonesOrigin_e
    {
    }

    public enum swDwgPaperSizes_e
    {
        swDwgPaperAsize = 0,
        swDwgPaperAsizeVertical = 1,
        swDwgPaperBsize = 2,
        swDwgPaperCsize = 3,
        swDwgPaperDsize = 4,
        swDwgPaperEsize = 5,
        swDwgPaperA4size = 6,
        swDwgPaperA4sizeVertical = 7,
        swDwgPaperA3size = 8,
        swDwgPaperA2size = 9,
        swDwgPaperA1size = 10,
        swDwgPaperA0size = 11,
        swDwgPapersUserDefined = 12,
    }

    public enum swDwgTemplates_e
    {
        swDwgTemplateAsize = 0,
        swDwgTemplateAsizeVertical = 1,
        swDwgTemplateBsize = 2,
        swDwgTemplateCsize = 3,
        swDwgTemplateDsize = 4,
        swDwgTemplateEsize = 5,
        swDwgTemplateA4size = 6,
        swDwgTemplateA4sizeVertical = 7,
        swDwgTemplateA3size = 8,
        swDwgTemplateA2size = 9,
        swDwgTemplateA1size = 10,
        swDwgTemplateA0size = 11,
        swDwgTemplateCustom = 12,
        swDwgTemplateNone = 13,
    }

    public enum swDxfFormat_e
    {
        swDxfFormat_R12 = 0,
        swDxfFormat_R13 = 1,
        swDxfFormat_R14 = 2,
        swDxfFormat_R2000 = 3,
        swDxfFormat_R2004 = 4,
        swDxfFormat_R2007 = 5,
        swDxfFormat_R2010 = 6,
        swDxfFormat_R2013 = 7,
        swDxfFormat_R2018 = 8,
    }

    public enum swDxfMultisheet_e
    {
    }

    public enum swExportDataFileType_e
    {
        swExportPdfData = 1,
    }

    public enum swExportDataSheetsToExport_e
    {
        swExportData_ExportCurrentSheet = 1,
        swExportData_ExportAllSheets = 2,
        swExportData_ExportSpecifiedSheets = 3,
    }

    public enum swExportToDWG_e
    {
        swExportToDWG_None = 0,
        swExportToDWG_ExportSheetMetal = 1,
        swExportToDWG_ExportSelectedFacesOrLoops = 2,
        swExportToDWG_ExportAnnotationViews = 3,
    }

    public enum swWindowState_e
    {
        swWindowNormal = 0,
        swWindowMinimized = 1,
        swWindowMaximized = 2,
    }

    public enum swFileLoadError_e
    {
        swGenericError = 1,
        swFileNotFoundError = 2,
        swIdMatchError = 16,
    }

    public enum swFileLoadWarning_e
    {
        swFileLoadWarning_IdMismatch = 1,
        swFileLoadWarning_ReadOnly = 2,
        swFileLoadWarning_SharingViolation = 4,
        swFileLoadWarning_DrawingANSIUpdate = 8,
        swFileLoadWarning_SheetScaleUpdate = 16,
        swFileLoadWarning_NeedsRegen = 32,
        swFileLoadWarning_BasePartNotLoaded = 64,
        swFileLoadWarning_AlreadyOpen = 128,
    }

    public enum swFileSaveType_e
    {
        swFileSave = 1,
        swFileSaveAs = 2,
        swFileSaveAsCopy = 3,
        swFileSaveAsCopyAndOpen = 4,
    }

    public enum swFileSaveTypes_e
    {
        swFileSave = 1,
        swFileSaveAs = 2,
        swFileSaveAsCopy = 3,
        swFileSaveAsCopyAndOpen = 4,
    }

    public enum swFractionDisplay_e
    {
        swDECIMAL = 0,
        swFRACTION = 1,
    }

    public enum swHoleTableTagStyle_e
    {
    }

    public enum swImageQualityShaded_e
    {
    }

    public enum swImageQualityWireframe_e
    {
    }

    public enum swInConfigurationOpts_e
    {
        swConfigPropertySuppressFeatures = 0,
        swThisConfiguration = 1,
        swAllConfiguration = 2,
        swSpecifyConfiguration = 3,
        swLinkedToParent = 4,
        swSpeedpakConfiguration = 5,
    }

    public enum swLeaderSide_e
    {
    }

    public enum swLeaderStyle_e
    {
    }

    public enum swLengthUnit_e
    {
        swMM = 0,
        swCM = 1,
        swMETER = 2,
        swINCHES = 3,
        swFEET = 4,
        swFEETINCHES = 5,
        swANGSTROM = 6,
        swNANOMETER = 7,
        swMICRON = 8,
        swMIL = 9,
        swUIN = 10,
    }

    public enum swLineEndCaps_e
    {
    }

    public enum swLineStyles_e
    {
        swLineCONTINUOUS = 0,
        swLineHIDDEN = 1,
        swLinePHANTOM = 2,
        swLineCHAIN = 3,
        swLineCENTER = 4,
        swLineSTITCH = 5,
        swLineCHAINTHICK = 6,
    }

    public enum swLineWeights_e
    {
        swLW_THIN = 0,
        swLW_NORMAL = 1,
        swLW_THICK = 2,
        swLW_THICK2 = 3,
        swLW_THICK3 = 4,
        swLW_THICK4 = 5,
        swLW_THICK5 = 6,
        swLW_THICK6 = 7,
        swLW_NUMBER = 8,
    }

    public enum swLoadAddinError_e
    {
        swLoadAddinError_NoError = 0,
        swSuccess = 0,
        swAddinNotLoaded = 1,
        swAddinAlreadyLoaded = 2,
    }

    public enum swLocationLabelText_e
    {
    }

    public enum swMateAlign_e
    {
        swMateAlignALIGNED = 0,
        swMateAlignANTI_ALIGNED = 1,
        swMateAlignCLOSEST = 2,
    }

    public enum swMateType_e
    {
        swMateCOINCIDENT = 0,
        swMateCONCENTRIC = 1,
        swMatePERPENDICULAR = 2,
        swMatePARALLEL = 3,
        swMateTANGENT = 4,
        swMateDISTANCE = 5,
        swMateANGLE = 6,
        swMateUNKNOWN = 7,
        swMateSYMMETRIC = 8,
        swMateCAMFOLLOWER = 9,
        swMateGEAR = 10,
        swMateWIDTH = 11,
        swMateLOCKTOPLANE = 12,
        swMateSCREW = 13,
        swMateLINEARCOUPLER = 14,
        swMateUNIVERSALJOINT = 15,
        swMateCOORDINATE = 16,
        swMateSLOT = 17,
        swMateHINGE = 18,
        swMateSLIDER = 19,
        swMatePROFILECENTER = 20,
        swMateMAGNETIC = 21,
    }

    public enum swMoveCopyError_e
    {
    }

    public enum swMoveCopyOptions_e
    {
        swMoveCopyOptionsOverwriteExistingDocs = 1,
    }

    public enum swNotifyEntityType_e
    {
        swNotifyConfiguration = 1,
        swNotifyComponent = 2,
        swNotifyFeature = 3,
        swNotifyDerivedConfiguration = 4,
        swNotifyDrawingSheet = 5,
        swNotifyDrawingView = 6,
        swNotifyComponentInternal = 7,
    }

    public enum swPageSetupOrientation_e
    {
        swPageSetupOrientation_Portrait = 1,
        swPageSetupOrientation_Landscape = 2,
    }

    public enum swParamType_e
    {
        swParamTypeDouble = 1,
        swParamTypeInteger = 2,
        swParamTypeString = 3,
        swParamTypeDVector = 4,
    }

    public enum swPunchTableTagStyle_e
    {
    }

    public enum swRebuildOnActivation_e
    {
        swUserDecision = 0,
        swDontRebuildActiveDoc = 1,
        swRebuildActiveDoc = 2,
    }

    public enum swRevisionTableMultipleSheetStyle_e
    {
    }

    public enum swRevisionTableSymbolShape_e
    {
    }

    public enum swRevisionTableTagStyle_e
    {
    }

    public enum swRunMacroError_e
    {
        swRunMacroError_InvalidArg = 1,
        swRunMacroError_MacrosAreDisabled = 2,
    }

    public enum swSaveAsOptions_e
    {
        swSaveAsOptions_Silent = 1,
        swSaveAsOptions_Copy = 2,
        swSaveAsOptions_SaveReferenced = 4,
        swSaveAsOptions_AvoidRebuildOnSave = 8,
        swSaveAsOptions_UpdateInactiveViews = 16,
        swSaveAsOptions_OverrideSaveEmodel = 32,
        swSaveAsOptions_SaveEmodelData = 64,
        swSaveAsOptions_DetachedDrawing = 128,
        swSaveAsOptions_IgnoreBiography = 256,
    }

    public enum swSaveAsVersion_e
    {
        swSaveAsCurrentVersion = 0,
        swSaveAsFormatProE = 2,
        swSaveAsStandardDrawing = 3,
        swSaveAsDetachedDrawing = 4,
    }

    public enum swSelectOption_e
    {
        swSelectOptionDefault = 0,
        swSelectOptionExtensive = 1,
    }

    public enum swSelectType_e
    {
        swSelNOTHING = 0,
        swSelEDGES = 1,
        swSelFACES = 2,
        swSelVERTICES = 3,
        swSelDATUMPLANES = 4,
        swSelDATUMAXES = 5,
        swSelDATUMPOINTS = 6,
        swSelOLEITEMS = 7,
        swSelATTRIBUTES = 8,
        swSelSKETCHES = 9,
        swSelSKETCHSEGS = 10,
        swSelSKETCHPOINTS = 11,
        swSelDRAWINGVIEWS = 12,
        swSelGTOLS = 13,
        swSelDIMENSIONS = 14,
        swSelNOTES = 15,
        swSelSECTIONLINES = 16,
        swSelDETAILCIRCLES = 17,
        swSelSECTIONTEXT = 18,
        swSelSHEETS = 19,
        swSelCOMPONENTS = 20,
        swSelMATES = 21,
        swSelBODYFEATURES = 22,
        swSelREFCURVES = 23,
        swSelEXTSKETCHSEGS = 24,
        swSelEXTSKETCHPOINTS = 25,
        swSelHELIX = 26,
        swSelREFSURFACES = 27,
        swSelCENTERMARKS = 28,
        swSelINCONTEXTFEAT = 29,
        swSelMATEGROUP = 30,
        swSelBREAKLINES = 31,
        swSelINCONTEXTFEATS = 32,
        swSelMATEGROUPS = 33,
        swSelSKETCHTEXT = 34,
        swSelSFSYMBOLS = 35,
        swSelDATUMTAGS = 36,
        swSelCOMPPATTERN = 37,
        swSelWELDS = 38,
        swSelCTHREADS = 39,
        swSelDTMTARGS = 40,
        swSelPOINTREFS = 41,
        swSelDCABINETS = 42,
        swSelEXPLVIEWS = 43,
        swSelEXPLSTEPS = 44,
        swSelEXPLLINES = 45,
        swSelSILHOUETTES = 46,
        swSelCONFIGURATIONS = 47,
        swSelOBJHANDLES = 48,
        swSelARROWS = 49,
        swSelZONES = 50,
        swSelREFEDGES = 51,
        swSelREFFACES = 52,
        swSelREFSILHOUETTE = 53,
        swSelBOMS = 54,
        swSelEQNFOLDER = 55,
        swSelSKETCHHATCH = 56,
        swSelIMPORTFOLDER = 57,
        swSelVIEWERHYPERLINK = 58,
        swSelMIDPOINTS = 59,
        swSelCUSTOMSYMBOLS = 60,
        swSelCOORDSYS = 61,
        swSelDATUMLINES = 62,
        swSelROUTECURVES = 63,
        swSelBOMTEMPS = 64,
        swSelROUTEPOINTS = 65,
        swSelCONNECTIONPOINTS = 66,
        swSelROUTESWEEPS = 67,
        swSelPOSGROUP = 68,
        swSelBROWSERITEM = 69,
        swSelFABRICATEDROUTE = 70,
        swSelSKETCHPOINTFEAT = 71,
        swSelEMPTYSPACE = 72,
        swSelLIGHTS = 73,
        swSelWELDMENT = 74,
        swSelCUTLIST = 75,
        swSelSUBWELDFOLDER = 76,
        swSelFTRFOLDER = 94,
        swSelBOMFEATURES = 97,
    }

    public enum swSetValueReturnStatus_e
    {
        swSetValue_Successful = 0,
    }

    public enum swSheetMetalBendNotesBorderSize_e
    {
    }

    public enum swSheetMetalMBDBendNotesStyle_e
    {
    }

    public enum swSMBendState_e
    {
        swSMBendNotApplicable = 0,
        swSMBendStateSharps = 1,
        swSMBendStateFlattened = 2,
        swSMBendStateFolded = 3,
    }

    public enum swStandardViews_e
    {
        swFrontView = 1,
        swBackView = 2,
        swLeftView = 3,
        swRightView = 4,
        swTopView = 5,
        swBottomView = 6,
        swIsometricView = 7,
        swTrimetricView = 8,
        swDimetricView = 9,
    }

    public enum swSummInfoField_e
    {
        swSumInfoTitle = 0,
        swSumInfoSubject = 1,
        swSumInfoAuthor = 2,
        swSumInfoKeywords = 3,
        swSumInfoComment = 4,
        swSumInfoSavedBy = 5,
        swSumInfoCreateDate = 6,
        swSumInfoSaveDate = 7,
        swSumInfoCreateDate2 = 8,
        swSumInfoSaveDate2 = 9,
    }

    public enum swSuppressionError_e
    {
        swSuppressionBadComponent = 0,
        swSuppressionBadState = 1,
        swSuppressionChangeOk = 2,
        swSuppressionChangeFailed = 3,
    }

    public enum swTableAnnotationType_e
    {
        swTableAnnotation_General = 0,
        swTableAnnotation_HoleChart = 1,
        swTableAnnotation_BillOfMaterials = 2,
        swTableAnnotation_RevisionBlock = 3,
        swTableAnnotation_WeldmentCutList = 4,
        swTableAnnotation_TitleBlock = 5,
        swTableAnnotation_BendTable = 6,
        swTableAnnotation_PunchTable = 7,
        swTableAnnotation_GeneralTolerance = 8,
        swTableAnnotation_WeldTable = 9,
    }

    public enum swTableColumnTypes_e
    {
        swRevisionTableColumnType_Revision = 302,
        swRevisionTableColumnType_Description = 303,
        swRevisionTableColumnType_Date = 304,
        swRevisionTableColumnType_Approved = 305,
    }

    public enum swTableHeaderPosition_e
    {
        swTableHeader_None = 0,
        swTableHeader_Top = 1,
        swTableHeader_Bottom = 2,
    }

    public enum swTextAlignmentVertical_e
    {
    }

    public enum swTextJustification_e
    {
    }

    public enum swUnitsDecimalRounding_e
    {
    }

    public enum swUnitsEnergyUnit_e
    {
    }

    public enum swUnitsForce_e
    {
    }

    public enum swUnitsMassPropMass_e
    {
        swUnitsMassPropMass_Milligrams = 1,
        swUnitsMassPropMass_Grams = 2,
        swUnitsMassPropMass_Kilograms = 3,
        swUnitsMassPropMass_Pounds = 4,
    }

    public enum swUnitsMassPropVolume_e
    {
        swUnitsMassPropVolume_Angstroms3 = 1,
        swUnitsMassPropVolume_Nanometers3 = 2,
        swUnitsMassPropVolume_Microns3 = 3,
        swUnitsMassPropVolume_Millimeters3 = 4,
        swUnitsMassPropVolume_Centimeters3 = 5,
        swUnitsMassPropVolume_Meters3 = 6,
        swUnitsMassPropVolume_Microinches3 = 7,
        swUnitsMassPropVolume_Mils3 = 8,
        swUnitsMassPropVolume_Inches3 = 9,
        swUnitsMassPropVolume_Feet3 = 10,
    }

    public enum swUnitsPowerUnit_e
    {
    }

    public enum swUnitsTimeUnit_e
    {
    }

    public enum swUnitSystem_e
    {
        swUnitSystem_CGS = 1,
        swUnitSystem_MKS = 2,
        swUnitSystem_IPS = 3,
        swUnitSystem_Custom = 4,
        swUnitSystem_MMGS = 5,
    }

    public enum swUserPreferenceDoubleValue_e
    {
        swMaterialPropertyDensity = 7,
    }

    public enum swUserPreferenceIntegerValue_e
    {
        swDxfVersion = 0,
        swDxfOutputFonts = 1,
        swDxfMappingFileIndex = 2,
        swUnitsLinear = 47,
        swUnitsLinearDecimalDisplay = 48,
        swUnitsLinearDecimalPlaces = 49,
        swUnitsLinearFractionDenominator = 50,
        swUnitsAngular = 51,
        swUnitsAngularDecimalPlaces = 52,
        swDxfOutputNoScale = 136,
        swDxfMultiSheetOption = 253,
        swUnitsDualLinear = 254,
        swUnitsDualLinearDecimalDisplay = 255,
        swUnitsDualLinearDecimalPlaces = 256,
        swUnitsDualLinearFractionDenominator = 257,
        swUnitsMassPropLength = 258,
        swUnitsMassPropMass = 259,
        swUnitsMassPropVolume = 260,
        swUnitsMassPropDecimalPlaces = 261,
        swUnitsForce = 262,
        swUnitSystem = 263,
    }

    public enum swUserPreferenceOption_e
    {
        swDetailingNoOptionSpecified = 0,
    }

    public enum swUserPreferenceStringListValue_e
    {
    }

    public enum swUserPreferenceStringValue_e
    {
        swFileLocationsDocuments = 2,
        swFileLocationsCustomPropertyFiles = 23,
    }

    public enum swUserPreferenceTextFormat_e
    {
    }

    public enum swUserPreferenceToggle_e
    {
        swDxfMapping = 8,
    }

    public enum swUserUnitsType_e
    {
    }

    public enum swViewIndication_e
    {
    }

    public enum swZeroQuantityDisplay_e
    {
    }
}
