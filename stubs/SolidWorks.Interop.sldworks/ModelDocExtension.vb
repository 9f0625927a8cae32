' Stands in for SolidWorks.Interop.sldworks (SolidWorks API): ModelDocExtension, CustomPropertyManager,
' ConfigurationManager, Configuration and FeatureManager.
Namespace SolidWorks.Interop.sldworks

    Public Interface IModelDocExtension
        Function AddDisplayStateSpecificRenderMaterial(RenderMaterial As Object, DisplayStateOption As Integer, DisplayStateNames As Object, ByRef Id1 As Integer, ByRef Id2 As Integer) As Boolean
        Function AlignDimensions(AlignType As Integer, Spacing As Double) As Boolean
        Function CreateMassProperty2() As Object
        Function CreateRenderMaterial(FileName As String) As RenderMaterial
        ReadOnly Property CustomPropertyManager(ConfigName As String) As CustomPropertyManager
        Function DeleteSelection2(Options As Integer) As Boolean
        Function GetMassProperties2(Accuracy As Integer, ByRef Status As Integer, UseSystemUnits As Boolean) As Object
        Function GetMaterialPropertyValues(Config_opt As Integer, Config_names As Object) As Object
        Function SetMaterialPropertyValues(MaterialPropertyValues As Object, Config_opt As Integer, Config_names As Object) As Boolean
        Function GetDependencies(Traverseflag As Boolean, Searchflag As Boolean, AddReadOnlyInfo As Boolean, ViewOnly As Boolean, IncludeBrokenRefs As Boolean) As Object
        Function GetObjectByPersistReference3(PersistId As Object, ByRef ErrorCode As Integer) As Object
        Function GetPackAndGo() As PackAndGo
        Function GetPersistReference3(Dispatch As Object) As Object
        Function GetPLMID() As String
        Function GetPrintSpecification() As PrintSpecification
        Function GetUserPreferenceDouble(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Double
        Function SetUserPreferenceDouble(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Double) As Boolean
        Function GetUserPreferenceInteger(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Integer
        Function SetUserPreferenceInteger(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Integer) As Boolean
        Function GetUserPreferenceString(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As String
        Function SetUserPreferenceString(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As String) As Boolean
        Function GetUserPreferenceToggle(UserPreferenceValue As Integer, UserPreferenceOption As Integer) As Boolean
        Function SetUserPreferenceToggle(UserPreferenceValue As Integer, UserPreferenceOption As Integer, Value As Boolean) As Boolean
        Sub HideFeatureManager(Hide As Boolean)
        Function InsertBomTable3(TemplateName As String, X As Double, Y As Double, BomType As Integer, Configuration As String, Hidden As Boolean, IndentedNumberingType As Integer, DetailedCutList As Boolean) As BomTableAnnotation
        Function IsVirtualComponent3(Components As Object, ByRef IsVirtual As Object) As Boolean
        Sub PrintOut4(PrinterName As String, OutputFile As String, PrintSpecification As Object)
        Function RenameDocument(NewName As String) As Integer
        Function RunCommand(CommandID As Integer, NewTitle As String) As Boolean
        Function SaveAs(Name As String, Version As Integer, Options As Integer, ExportData As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
        Function SaveAs3(Name As String, Version As Integer, Options As Integer, ExportData As Object, AdvancedSaveAsOptions As Object, ByRef Errors As Integer, ByRef Warnings As Integer) As Boolean
        Function SavePackAndGo(PackAndGo As PackAndGo) As Object
        Sub SelectAll()
        Function SelectByID2(Name As String, Type As String, X As Double, Y As Double, Z As Double, Append As Boolean, Mark As Integer, Callout As Object, SelectOption As Integer) As Boolean
        Function UpgradeLegacyCustomProperties(UpgradeAssemblyComponents As Boolean) As Integer
        Property UsePageSetup As Integer
    End Interface

    Public Interface ModelDocExtension : Inherits IModelDocExtension
    End Interface

    Public Interface ICustomPropertyManager
        Function Add2(FieldName As String, FieldType As Integer, FieldValue As String) As Integer
        Function Add3(FieldName As String, FieldType As Integer, FieldValue As String, OverwriteExisting As Integer) As Integer
        ReadOnly Property Count As Integer
        Function Delete(FieldName As String) As Integer
        Sub Get2(FieldName As String, ByRef ValOut As String, ByRef ResolvedValOut As String)
        Function Get3(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String) As Boolean
        Function Get5(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String, ByRef WasResolved As Boolean) As Integer
        Function Get6(FieldName As String, UseCached As Boolean, ByRef ValOut As String, ByRef ResolvedValOut As String, ByRef WasResolved As Boolean, ByRef LinkToProperty As Boolean) As Integer
        Function GetAll3(ByRef PropNames As Object, ByRef PropTypes As Object, ByRef PropValues As Object, ByRef Resolved As Object, ByRef PropLink As Object) As Integer
        Function GetNames() As Object
        Function GetType2(FieldName As String) As Integer
        Function [Set](FieldName As String, FieldValue As String) As Integer
    End Interface

    Public Interface CustomPropertyManager : Inherits ICustomPropertyManager
    End Interface

    Public Interface IConfigurationManager
        ReadOnly Property ActiveConfiguration As Configuration
    End Interface

    Public Interface ConfigurationManager : Inherits IConfigurationManager
    End Interface

    Public Interface IConfiguration
        Property AlternateName As String
        Function GetChildren() As Object
        Function GetParent() As Configuration
        Function ApplyDisplayState(DisplayStateName As String) As Boolean
        Property BOMPartNoSource As Integer
        Property ChildComponentDisplayInBOM As Integer
        ReadOnly Property CustomPropertyManager As CustomPropertyManager
        Function GetRootComponent() As Object
        Function GetRootComponent3(Resolve As Boolean) As Object
        Property Name As String
    End Interface

    Public Interface Configuration : Inherits IConfiguration
    End Interface

    Public Interface IFeatureManager
        Property EnableFeatureTree As Boolean
        Function GetFeatures(TopLevelOnly As Boolean) As Object
    End Interface

    Public Interface FeatureManager : Inherits IFeatureManager
    End Interface

    Public Interface IPackAndGo
        Property AddPrefix As String
        Property AddSuffix As String
        Property FlattenToSingleFolder As Boolean
        Property IncludeDrawings As Boolean
        Property IncludeSimulationResults As Boolean
        Property IncludeToolboxComponents As Boolean
        Property IncludeSuppressed As Boolean
        Function SetSaveToName(UseDefault As Boolean, SaveToName As String) As Boolean
        Function GetDocumentNamesCount() As Integer
        Function GetDocumentNames(ByRef DocumentNames As Object) As Boolean
        Function GetDocumentSaveToNames(ByRef SaveToNames As Object, ByRef Statuses As Object) As Boolean
        Function SetDocumentSaveToNames(SaveToNames As Object) As Boolean
    End Interface

    Public Interface PackAndGo : Inherits IPackAndGo
    End Interface

End Namespace
