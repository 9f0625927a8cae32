Namespace SolbeLia.ObveVik

    ' The private fields that the methods of these classes read and set.

    Partial Public Class ActivityTypeSection
        Private _activityType As String
        Private _id As String
    End Class

    Partial Public MustInherit Class BatchModeProfileSection
        Private _columns As BatchProfileColumnsSection
        Private _projectVariables As ProjectVariablesSection
        Private _customActions As BuiltinCustomActionSection
        Private _forEachCustomActionReferences As ForEachItemCustomActionReferencesSection
    End Class

    Partial Public Class ClassificationSection
        Private _rules As ClassificationRulesSection
    End Class

    Partial Public Class ExternalReference
        Private _rootSection As RootSection
    End Class

    Partial Public Class PropertiesModeSection
        Private _userInterfaces As UserInterfacesSection
        Private _tableViews As TableViewsSection
        Private _classifications As ClassificationsSection
        Private _activites As ModeActivitiesSection
    End Class

    Partial Public Class ListsSection
        Private _regularLists As RegularListsSection
        Private _fileLists As FileListsSection
        Private _databaseLists As DatabaseListsSection
        Private _materialLists As MaterialListsSection
        Private _httpLists As HttpListsSection
    End Class

    Partial Public Class NumberSequenceValueProvider
        Private _section As VariableSection
    End Class

    Partial Public Class ClassificationDefaultValueSection
        Private _defaultValueType As DefaultValueType
    End Class

    Partial Public Class VariableDefaultValueSection
        Private _defaultValueType As DefaultValueType
    End Class

    Partial Public Class SelectorVariableTypeSection
        Private _selectionData As String
        Private _value As String
        Private _expression As String
    End Class

    Partial Public Class VariableValidationSection
        Private _validationType As VariableValidationType
    End Class

End Namespace
