' Stands in for SolidWorks.Interop.sldworks (SolidWorks API): the document interfaces IModelDoc2/ModelDoc2,
' PartDoc, AssemblyDoc and DrawingDoc (their events come from SolidWorks.Interop.sldworks.Events).
Namespace SolidWorks.Interop.sldworks

    Public Interface IModelDoc2
        ReadOnly Property ActiveView As Object
        Sub ClearSelection()
        Sub ClearSelection2(All As Boolean)
        ReadOnly Property ConfigurationManager As ConfigurationManager
        Property CustomInfo2(Configuration As String, FieldName As String) As String
        Function DeleteConfiguration2(ConfigurationName As String) As Boolean
        Function DeleteSelection(Confirmation As Boolean) As Boolean
        Function EditRebuild3() As Boolean
        Function EditSuppress2() As Boolean
        Function EditUnsuppress2() As Boolean
        ReadOnly Property Extension As ModelDocExtension
        ReadOnly Property FeatureManager As FeatureManager
        Function FirstFeature() As Object
        Function ForceRebuild3(TopOnly As Boolean) As Boolean
        Function GetActiveConfiguration() As Object
        Function GetBendState() As Integer
        Function GetConfigurationByName(Name As String) As Object
        Function GetConfigurationNames() As Object
        Function GetEquationMgr() As EquationMgr
        Function GetFirstAnnotation2() As Object
        Function GetFirstModelView() As Object
        Function GetLayerManager() As Object
        Function GetModelViewNames() As Object
        Function GetNext() As Object
        Function GetPathName() As String
        Function GetSaveFlag() As Boolean
        Function GetTitle() As String
        Function [GetType]() As Integer
        Function GetUserPreferenceIntegerValue(UserPreferenceValue As Integer) As Integer
        Function SetUserPreferenceIntegerValue(UserPreferenceValue As Integer, Value As Integer) As Boolean
        Function GetUserPreferenceToggle(UserPreferenceValue As Integer) As Boolean
        Sub SetUserPreferenceToggle(UserPreferenceValue As Integer, OnFlag As Boolean)
        Function GetUserPreferenceDoubleValue(UserPreferenceValue As Integer) As Double
        Function SetUserPreferenceDoubleValue(UserPreferenceValue As Integer, Value As Double) As Boolean
        Function GetUserPreferenceStringValue(UserPreferenceValue As Integer) As String
        Function SetUserPreferenceStringValue(UserPreferenceValue As Integer, Value As String) As Boolean
        Sub GraphicsRedraw2()
        Function IsOpenedReadOnly() As Boolean
        Function IsOpenedViewOnly() As Boolean
        Property MaterialPropertyValues As Object
        ReadOnly Property ModelViewManager As ModelViewManager
        ReadOnly Property PageSetup As Object
        Function Parameter(Name As String) As Object
        Function ReloadOrReplace([ReadOnly] As Boolean, ReplaceFileName As String, DiscardChanges As Boolean) As Integer
        Function Save3(Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
        Function SaveAs4(Name As String, Version As Integer, Options As Integer, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
        ReadOnly Property SelectionManager As Object
        Sub SetSaveFlag()
        Function ShowConfiguration2(ConfigurationName As String) As Boolean
        Sub ShowNamedView2(VName As String, ViewId As Integer)
        Property SummaryInfo(FieldId As Integer) As String
        Sub ViewZoomin()
        Sub ViewZoomtofit2()
        Property Visible As Boolean
    End Interface

    Public Interface ModelDoc2 : Inherits IModelDoc2
    End Interface

    Public Interface IPartDoc
        Function ExportToDWG2(FilePath As String, ModelName As String, Action As Integer, ExportToSingleFile As Boolean, Alignment As Object, IsXDirFlipped As Boolean, IsYDirFlipped As Boolean, SheetMetalOptions As Integer, Views As Object) As Boolean
        Function FeatureByName(Name As String) As Object
        Function GetMaterialPropertyName(ByRef Database As String) As String
        Function GetMaterialPropertyName2(ConfigName As String, ByRef Database As String) As String
        Function IsWeldment() As Boolean
        Function SaveToFile3(FileName As String, SaveOptions As Integer, CreateSaveAsOptions As Integer, OverrideDefaultTransforms As Boolean, NameOfTransformTo As String, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
        Sub SetMaterialPropertyName(Database As String, Name As String)
        Sub SetMaterialPropertyName2(ConfigName As String, Database As String, Name As String)
    End Interface

    Public Interface PartDoc : Inherits IPartDoc, DPartDocEvents_Event
    End Interface

    Public Interface IAssemblyDoc
        Function AddComponent5(CompName As String, ConfigOption As Integer, NewConfigName As String, UseConfigForPartReferences As Boolean, ExistingConfigName As String, X As Double, Y As Double, Z As Double) As Component2
        Function AddMate3(MateTypeFromEnum As Integer, AlignFromEnum As Integer, Flip As Boolean, Distance As Double, DistanceAbsUpperLimit As Double, DistanceAbsLowerLimit As Double, GearRatioNumerator As Double, GearRatioDenominator As Double, Angle As Double, AngleAbsUpperLimit As Double, AngleAbsLowerLimit As Double, ForPositioningOnly As Boolean, ByRef ErrorStatus As Integer) As Mate2
        Function CompConfigProperties4(Suppression As Integer, Solving As Integer, Visibility As Boolean, FeatureDetails As Boolean, ConfigName As String, ExcludeFromBOM As Boolean) As Boolean
        Function DeleteSelections(Options As Integer) As Boolean
        Function FeatureByName(Name As String) As Object
        Function GetComponentByName(CompName As String) As Component2
        Function GetComponents(ToplevelOnly As Boolean) As Object
        Function GetEditTarget() As Object
        Function GetLightWeightComponentCount() As Integer
        Function ReplaceComponents(FileName As String, ConfigName As String, ReplaceAllInstance As Boolean, ReAttachMates As Boolean) As Boolean
        Function ResolveAllLightWeightComponents(WarnUser As Boolean) As Integer
        Function ResolveAllLightweight() As Boolean
    End Interface

    Public Interface AssemblyDoc : Inherits IAssemblyDoc, DAssemblyDocEvents_Event
    End Interface

    Public Interface IDrawingDoc
        Function ActivateSheet(Name As String) As Boolean
        Function GetCurrentSheet() As Object
        Function GetFirstView() As Object
        Function GetSheetNames() As Object
        Function GetViews() As Object
        Function SetupSheet3(Name As String, PaperSize As Integer, TemplateIn As Integer, Scale1 As Double, Scale2 As Double, FirstAngle As Boolean, TemplateName As String, Width As Double, Height As Double) As Boolean
        Function Sheet(Name As String) As Sheet
    End Interface

    Public Interface DrawingDoc : Inherits IDrawingDoc, DDrawingDocEvents_Event
    End Interface

End Namespace
