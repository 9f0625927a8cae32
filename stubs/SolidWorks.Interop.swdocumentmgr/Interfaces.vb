' Stand-in for the SOLIDWORKS Document Manager interop (SolidWorks.Interop.swdocumentmgr): its interfaces.
' Each numbered interface derives from the one before it; the members the project calls sit on the first
' interface of each family, so every numbered version and every coclass interface exposes them.

Namespace SolidWorks.Interop.swdocumentmgr

#Region "Class factory and application"

    Public Interface ISwDMClassFactory
        Function GetApplication(LicenseKey As String) As SwDMApplication
    End Interface

    Public Interface SwDMClassFactory
        Inherits ISwDMClassFactory
    End Interface

    Public Interface ISwDMApplication
        Function GetDocument(FullPathName As String, docType As SwDmDocumentType, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As SwDMDocument
        Function GetSearchOptionObject() As SwDMSearchOption
        Function GetLatestSupportedFileVersion() As Integer
    End Interface

    Public Interface ISwDMApplication4
        Inherits ISwDMApplication
    End Interface

    Public Interface SwDMApplication
        Inherits ISwDMApplication4
    End Interface

    Public Interface ISwDMSearchOption
        Property SearchFilters As Integer
    End Interface

    Public Interface SwDMSearchOption
        Inherits ISwDMSearchOption
    End Interface

#End Region

#Region "Document"

    Public Interface ISwDMDocument
        ReadOnly Property FullName As String
        Property Title As String
        Property Author As String
        Property Comments As String
        Property Subject As String
        Property Keywords As String
        ReadOnly Property ConfigurationManager As SwDMConfigurationMgr
        Function GetCustomPropertyNames() As Object
        Function GetCustomPropertyValues(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String
        Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Function DeleteCustomProperty(FieldName As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
        Function GetSheets() As Object
        Function GetViews() As Object
        Function GetActiveSheetName() As String
        Function GetCutListItems2() As Object
        Function GetSwDmSettingInteger(Setting As Integer) As Integer
        Function GetSwDmSettingToggle(Setting As Integer) As Boolean
        Function GetTableNames(TableType As SwDmTableType) As Object
        Function GetTable(TableName As String) As SwDMTable
        Sub GetXmlStream(FileName As String, ByRef Result As SwDmXmlDataError)
        Function GetAllExternalReferences4(pSrcOption As SwDMSearchOption, ByRef brokenRefVar As Object, ByRef isVirtual As Object, ByRef timeStamp As Object) As Object
        Sub ReplaceReference(OldPath As String, NewPath As String)
        Function Save() As SwDmDocumentSaveError
        Function SaveAs(FileName As String) As SwDmDocumentSaveError
        Sub CloseDoc()
    End Interface

    Public Interface ISwDMDocument11
        Inherits ISwDMDocument
    End Interface

    Public Interface ISwDMDocument12
        Inherits ISwDMDocument11
    End Interface

    Public Interface ISwDMDocument14
        Inherits ISwDMDocument12
    End Interface

    Public Interface ISwDMDocument16
        Inherits ISwDMDocument14
    End Interface

    Public Interface ISwDMDocument19
        Inherits ISwDMDocument16
    End Interface

    Public Interface ISwDMDocument20
        Inherits ISwDMDocument19
    End Interface

    Public Interface ISwDMDocument26
        Inherits ISwDMDocument20
    End Interface

    Public Interface SwDMDocument
        Inherits ISwDMDocument
    End Interface

    Public Interface SwDMDocument12
        Inherits ISwDMDocument12
    End Interface

    Public Interface SwDMDocument26
        Inherits ISwDMDocument26
    End Interface

#End Region

#Region "Configurations"

    Public Interface ISwDMConfigurationMgr
        Function GetConfigurationNames() As Object
        Function GetActiveConfigurationName() As String
        Function GetConfigurationByName(ConfigName As String) As SwDMConfiguration
    End Interface

    Public Interface ISwDMConfigurationMgr2
        Inherits ISwDMConfigurationMgr
        Function GetConfigurationByName2(ConfigName As String, ByRef ErrorCode As SwDMConfigurationError) As SwDMConfiguration
    End Interface

    Public Interface SwDMConfigurationMgr
        Inherits ISwDMConfigurationMgr
    End Interface

    Public Interface SwDMConfigurationMgr2
        Inherits ISwDMConfigurationMgr2
    End Interface

    Public Interface ISwDMConfiguration
        ReadOnly Property Name As String
        Function GetCustomPropertyNames() As Object
        Function GetCustomPropertyValues(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String
        Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Function DeleteCustomProperty(FieldName As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
        Function GetComponents() As Object
        Function GetCutListItems() As Object
        Function GetMassProperties(ByRef status As SwDmMassPropError) As Object
        Function GetPreviewBitmapBytes(ByRef result As SwDmPreviewError) As Object
        Function GetParentConfigurationName() As String
        ReadOnly Property BOMPartNoSource As Integer
        ReadOnly Property AlternateName As String
        ReadOnly Property ShowChildComponentsInBOM As Integer
        ReadOnly Property ShowChildComponentsInBOM2 As Integer
    End Interface

    Public Interface ISwDMConfiguration2
        Inherits ISwDMConfiguration
    End Interface

    Public Interface ISwDMConfiguration5
        Inherits ISwDMConfiguration2
    End Interface

    Public Interface ISwDMConfiguration10
        Inherits ISwDMConfiguration5
    End Interface

    Public Interface ISwDMConfiguration12
        Inherits ISwDMConfiguration10
    End Interface

    Public Interface ISwDMConfiguration14
        Inherits ISwDMConfiguration12
    End Interface

    Public Interface ISwDMConfiguration17
        Inherits ISwDMConfiguration14
    End Interface

    Public Interface SwDMConfiguration
        Inherits ISwDMConfiguration
    End Interface

    Public Interface SwDMConfiguration2
        Inherits ISwDMConfiguration2
    End Interface

    Public Interface SwDMConfiguration5
        Inherits ISwDMConfiguration5
    End Interface

    Public Interface SwDMConfiguration10
        Inherits ISwDMConfiguration10
    End Interface

    Public Interface SwDMConfiguration14
        Inherits ISwDMConfiguration14
    End Interface

    Public Interface SwDMConfiguration17
        Inherits ISwDMConfiguration17
    End Interface

#End Region

#Region "Components"

    Public Interface ISwDMComponent
        ReadOnly Property Name As String
        ReadOnly Property Name2 As String
        ReadOnly Property PathName As String
        ReadOnly Property ConfigurationName As String
        ReadOnly Property ComponentReference As String
        ReadOnly Property IsVirtual As Boolean
        ReadOnly Property ExcludeFromBOM As Integer
        Function IsSuppressed() As Boolean
        Function IsEnvelope() As Boolean
        Function GetDocument2(bReadOnly As Boolean, searchOption As SwDMSearchOption, ByRef result As SwDmDocumentOpenError) As SwDMDocument
    End Interface

    Public Interface ISwDMComponent5
        Inherits ISwDMComponent
    End Interface

    Public Interface ISwDMComponent7
        Inherits ISwDMComponent5
    End Interface

    Public Interface ISwDMComponent10
        Inherits ISwDMComponent7
    End Interface

    Public Interface ISwDMComponent11
        Inherits ISwDMComponent10
    End Interface

    Public Interface SwDMComponent5
        Inherits ISwDMComponent5
    End Interface

    Public Interface SwDMComponent10
        Inherits ISwDMComponent10
    End Interface

    Public Interface SwDMComponent11
        Inherits ISwDMComponent11
    End Interface

#End Region

#Region "Cut lists"

    Public Interface ISwDMCutListItem
        ReadOnly Property Name As String
        ReadOnly Property Quantity As Integer
        ReadOnly Property CutlistType As swDMCutListType_e
        ReadOnly Property ExcludeFromCutlist As swDMCutListExclusionStatus_e
        Function GetCustomPropertyNames() As Object
        Function GetCustomPropertyValue2(FieldName As String, ByRef FieldType As SwDmCustomInfoType, ByRef LinkedTo As String) As String
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Function DeleteCustomProperty(FieldName As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
    End Interface

    Public Interface ISwDMCutListItem2
        Inherits ISwDMCutListItem
    End Interface

    Public Interface ISwDMCutListItem4
        Inherits ISwDMCutListItem2
    End Interface

#End Region

#Region "Drawings"

    Public Interface ISwDMSheet
        ReadOnly Property Name As String
        Function GetViews() As Object
        Function GetPreviewPNGBitmapBytes(ByRef result As SwDmPreviewError) As Object
    End Interface

    Public Interface ISwDMSheet3
        Inherits ISwDMSheet
    End Interface

    Public Interface ISwDMSheet4
        Inherits ISwDMSheet3
    End Interface

    Public Interface ISwDMView
        ReadOnly Property Name As String
        ReadOnly Property ReferencedDocument As String
        ReadOnly Property ReferencedConfiguration As String
    End Interface

    Public Interface ISwDMTable
        ReadOnly Property Name As String
        Function GetRowCount() As Integer
        Function GetColumnCount() As Integer
        Function GetHeaderStyle() As SwDmTableHeaderStyle
        Function GetColumnType(Column As Integer) As SwDmColumnType
        Sub GetCellText(Row As Integer, Column As Integer, ByRef Text As String)
    End Interface

    Public Interface SwDMTable
        Inherits ISwDMTable
    End Interface

    Public Interface Table
        Inherits ISwDMTable
    End Interface

#End Region

End Namespace
