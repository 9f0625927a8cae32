' Stand-in for the older SOLIDWORKS Document Manager interop (SwDocumentMgr): its interfaces.
' Numbered interfaces derive from the one before; the members the project calls sit on the first of each family.

Namespace SwDocumentMgr

    Public Interface ISwDMClassFactory
        Function GetApplication(LicenseKey As String) As SwDMApplication
    End Interface

    Public Interface SwDMClassFactory
        Inherits ISwDMClassFactory
    End Interface

    Public Interface ISwDMApplication
        Function GetDocument(FullPathName As String, docType As SwDmDocumentType, allowReadOnly As Boolean, ByRef result As SwDmDocumentOpenError) As SwDMDocument
        Function GetSearchOptionObject() As SwDMSearchOption
    End Interface

    Public Interface SwDMApplication
        Inherits ISwDMApplication
    End Interface

    Public Interface ISwDMSearchOption
        Property SearchFilters As Integer
    End Interface

    Public Interface SwDMSearchOption
        Inherits ISwDMSearchOption
    End Interface

    Public Interface ISwDMDocument
        ReadOnly Property FullName As String
        ReadOnly Property ConfigurationManager As SwDMConfigurationMgr
        Function GetCustomPropertyNames() As Object
        Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Function DeleteCustomProperty(FieldName As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
        Function GetCutListItems2() As Object
        Function GetAllExternalReferences4(pSrcOption As SwDMSearchOption, ByRef brokenRefVar As Object, ByRef isVirtual As Object, ByRef timeStamp As Object) As Object
        Sub ReplaceReference(OldPath As String, NewPath As String)
        Function Save() As SwDmDocumentSaveError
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

    Public Interface SwDMDocument
        Inherits ISwDMDocument
    End Interface

    Public Interface SwDMDocument12
        Inherits ISwDMDocument12
    End Interface

    Public Interface ISwDMConfigurationMgr
        Function GetConfigurationNames() As Object
        Function GetActiveConfigurationName() As String
        Function GetConfigurationByName(ConfigName As String) As SwDMConfiguration
    End Interface

    Public Interface SwDMConfigurationMgr
        Inherits ISwDMConfigurationMgr
    End Interface

    Public Interface ISwDMConfiguration
        ReadOnly Property Name As String
        Function GetCustomPropertyNames() As Object
        Function GetCustomProperty(FieldName As String, ByRef FieldType As SwDmCustomInfoType) As String
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Function DeleteCustomProperty(FieldName As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
        Function GetComponents() As Object
    End Interface

    Public Interface ISwDMConfiguration5
        Inherits ISwDMConfiguration
    End Interface

    Public Interface SwDMConfiguration
        Inherits ISwDMConfiguration
    End Interface

    Public Interface SwDMConfiguration5
        Inherits ISwDMConfiguration5
    End Interface

    Public Interface ISwDMComponent
        ReadOnly Property Name As String
        ReadOnly Property PathName As String
        ReadOnly Property ConfigurationName As String
        Function IsSuppressed() As Boolean
    End Interface

    Public Interface ISwDMComponent5
        Inherits ISwDMComponent
    End Interface

    Public Interface SwDMComponent5
        Inherits ISwDMComponent5
    End Interface

    Public Interface ISwDMCutListItem
        ReadOnly Property Name As String
        Function GetCustomPropertyNames() As Object
        Function AddCustomProperty(FieldName As String, FieldType As SwDmCustomInfoType, FieldValue As String) As Boolean
        Sub SetCustomProperty(FieldName As String, FieldValue As String)
    End Interface

    Public Interface ISwDMCutListItem2
        Inherits ISwDMCutListItem
    End Interface

End Namespace
