' Each class here is a subclass of TranslatedProfileSectionErrorPresenter whose only code is a
' Friend constructor. That constructor passes the caller's IServiceContainer and one constant
' dotted key string to the base constructor. Every key starts with
' "Modes.ProfileEditorMode.ProfileSections.Errors." and, in all but one class, ends with the class
' name. No class adds fields, state or overrides, so any behaviour an instance has comes from the
' base. The types are Public, so other code can see them and test for them by type, but the Friend
' constructors mean only code in this assembly can create them.
Imports SolbeLia.Interfaces.Application

Public Class PdmNumberSeriesNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    ''' <summary>
    ''' The container is not checked here and goes straight to the base. Whatever happens with a
    ''' null container is decided by the base constructor alone.
    ''' </summary>
    Friend Sub New(serviceContainer As IServiceContainer)
        ' Key pattern: the prefix plus the class name gives
        ' "Modes.ProfileEditorMode.ProfileSections.Errors.PdmNumberSeriesNotSetError". The key is
        ' a literal string, not derived from the type name, so renaming a class leaves its key
        ' unchanged.
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.PdmNumberSeriesNotSetError")
    End Sub
End Class

Public Class OverrideFileNameMisconfiguredError
    Inherits TranslatedProfileSectionErrorPresenter

    ''' <summary>
    ''' Apart from the type itself, this string is the only thing that tells one presenter here from
    ''' another. Two classes given the same string would differ only by type.
    ''' </summary>
    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.OverrideFileNameMisconfiguredError")
    End Sub
End Class

Public Class ExcelRangeNotDefinedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ExcelRangeNotDefinedError")
    End Sub
End Class

''' <summary>
''' Template existence, target range existence and template file type each get their own type and
''' key. A check that finds more than one problem therefore needs a separate instance for each.
''' </summary>
Public Class ExcelTemplateDoesNotExistError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ExcelTemplateDoesNotExistError")
    End Sub
End Class

Public Class ExcelTargetRangeDoesNotExistError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ExcelTargetRangeDoesNotExistError")
    End Sub
End Class

Public Class ExcelTemplateInvalidFileTypeError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ExcelTemplateInvalidFileTypeError")
    End Sub
End Class

Public Class ReferencedVariableNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ReferencedVariableNotSelectedError")
    End Sub
End Class

Public Class ReferencedVariableGroupNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ReferencedVariableGroupNotSelectedError")
    End Sub
End Class

Public Class ListNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ListNotSelectedError")
    End Sub
End Class

''' <summary>
''' Numeric, time-span and date value failures are three separate types differing only in key. Code
''' that reacts to a bad value of any kind must test for each type.
''' </summary>
Public Class ValueNotNumericError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ValueNotNumericError")
    End Sub
End Class

Public Class ValueNotTimeSpanError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ValueNotTimeSpanError")
    End Sub
End Class

Public Class ValueNotDateError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ValueNotDateError")
    End Sub
End Class

Public Class ListColumnNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ListColumnNotSelectedError")
    End Sub
End Class

Public Class DisplayColumnNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.DisplayColumnNotSelectedError")
    End Sub
End Class

''' <summary>
''' Exception to the key pattern: the key ends in "NameMissingWarning", not the class name, so
''' searching for "SectionNameMissingWarning" will not find the key.
''' </summary>
Public Class SectionNameMissingWarning
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        ' Changing this string to follow the class name would change the key handed to the base.
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.NameMissingWarning")
    End Sub
End Class

Public Class FeatureNotRebuiltCorrectlyError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.FeatureNotRebuiltCorrectlyError")
    End Sub
End Class

Public Class DateFormatNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.DateFormatNotSetError")
    End Sub
End Class

Public Class PropertyNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.PropertyNotSetError")
    End Sub
End Class

Public Class TabHeaderNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.TabHeaderNotSetError")
    End Sub
End Class

''' <summary>
''' Derives from the same base as the Error classes. Nothing in this file separates warnings from
''' errors apart from the names and key text.
''' </summary>
Public Class ChildSectionHasErrorsWarning
    Inherits TranslatedProfileSectionErrorPresenter

    ''' <summary>
    ''' Only the container is taken, so this instance holds no reference to the child section that
    ''' has errors.
    ''' </summary>
    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ChildSectionHasErrorsWarning")
    End Sub
End Class

Public Class EmptyFileNameDefinitionError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.EmptyFileNameDefinitionError")
    End Sub
End Class

''' <summary>
''' No constructor in this file takes context such as a variable, section or value. An instance
''' cannot carry which variable was deleted, and any detail shown must come from elsewhere.
''' </summary>
Public Class SelectedVariableHasBeenDeletedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.SelectedVariableHasBeenDeletedError")
    End Sub
End Class

Public Class FileNameVariableNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.FileNameVariableNotSelectedError")
    End Sub
End Class

Public Class ClassificationsNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ClassificationsNotSelectedError")
    End Sub
End Class

Public Class RuleVariableNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.RuleVariableNotSelectedError")
    End Sub
End Class

Public Class RuleValueNotDefinedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.RuleValueNotDefinedError")
    End Sub
End Class

Public Class ValueNotDefinedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ValueNotDefinedError")
    End Sub
End Class

Public Class ValidationValueNotDefinedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ValidationValueNotDefinedError")
    End Sub
End Class

''' <summary>
''' The class name and key both use the spelling "Cassification". Because the key is literal, a
''' rename of either must be made in both places for them to stay matched.
''' </summary>
Public Class CassificationRuleClassificationNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.CassificationRuleClassificationNotSetError")
    End Sub
End Class

Public Class DirectoryRuleDirectoryNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.DirectoryRuleDirectoryNotSetError")
    End Sub
End Class

''' <summary>
''' Like the other warnings, this class has no argument naming the unused variable.
''' </summary>
Public Class UnusedVariableWarning
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.UnusedVariableWarning")
    End Sub
End Class

Public Class NumberGeneratorNotSelectedError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.NumberGeneratorNotSelectedError")
    End Sub
End Class

Public Class NoDimensionLinkTypesError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.NoDimensionLinkTypesError")
    End Sub
End Class

Public Class FormatNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.FormatNotSetError")
    End Sub
End Class

''' <summary>
''' The duplicate key itself is not passed in. The instance only signals that a clash exists, not
''' which variables share the key.
''' </summary>
Public Class VariableKeyNotUniqueError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.VariableKeyNotUniqueError")
    End Sub
End Class

Public Class ClassificationHasNoRulesWarning
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.ClassificationHasNoRulesWarning")
    End Sub
End Class

''' <summary>
''' This class and the next cover two different states of the same command activity setting: not set
''' at all, and set together with a custom action. They have distinct keys.
''' </summary>
Public Class CommandActivityNotSetError
    Inherits TranslatedProfileSectionErrorPresenter

    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.CommandActivityNotSetError")
    End Sub
End Class

Public Class CommandActivityAndCustomActionSetError
    Inherits TranslatedProfileSectionErrorPresenter

    ''' <summary>
    ''' Follows the standard pattern: the key is the prefix plus the class name, unchanged.
    ''' </summary>
    Friend Sub New(serviceContainer As IServiceContainer)
        MyBase.New(serviceContainer, "Modes.ProfileEditorMode.ProfileSections.Errors.CommandActivityAndCustomActionSetError")
    End Sub
End Class
