''' <summary>
''' Holds named Integer constants numbered implicitly in listed order from Manual = 0, so Global is
''' 1 and Model 2, which means inserting or reordering a member shifts every later value, while
''' Default and Property, like Global, need brackets as reserved words.
''' </summary>
Public Enum VariableValueSource
    Manual
    ''' <summary>
    ''' The brackets are needed because Global is a reserved word in Visual Basic.
    ''' </summary>
    [Global]
    Model
    Configuration
    ModelAndConfiguration
    Item
    ItemReference
    Hybrid
    ActionGlobalPreference
    ActionLastExecution
    AllConfigurations
    AllModelsInConfiguration
    Any
    Both
    Break
    CadDocument
    Cancel
    CatalogDefault
    ComputedValue
    ConfigurationAll
    ConfigurationCustomProperty
    ConfigurationProperty
    ConflictResolution
    Context
    CustomVariable
    Decide
    [Default]
    DerivedConfiguration
    DerivedConfigurations
    Document
    DocumentCustomProperty
    DocumentProperty
    DocumentVariable
    Fixed
    FromVariables
    Future
    GlobalVariable
    ItemProperty
    ItemReferenceProperty
    ModelConfiguration
    None
    NotSet
    [Property]
    ReferencedVariable
    Repository
    TemporaryTarget
    TemporaryTargetLink
    Unknown
    UserEntered
End Enum
