Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of ClassificationSection, FixedClassificationSection.
    ''' </summary>
    Public MustInherit Class ClassificationSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Public MustOverride Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
        Public Overridable Function ResolveReferencedParameterPaths() As List(Of String)
            Return Nothing
        End Function
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable ReadOnly Property IsStatic As Boolean
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of DirectoryRuleSection, InternallySavedComponentRuleSection, ClassificationRuleSection, RootDocumentRuleSection.
    ''' </summary>
    Public MustInherit Class ClassificationRuleSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Public MustOverride ReadOnly Property IsStatic As Boolean
        Public MustOverride ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Protected MustOverride Function CreateElement() As XElement
        Public MustOverride Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection, logger As SolbeLia.Interfaces.Application.ILogger) As Boolean
    End Class

    ''' <summary>
    ''' Base of ActivityActionStepSection, UpgradeCustomPropertiesActionStepSection.
    ''' </summary>
    Public MustInherit Class CustomActionStepSection
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of RestoreVariableValueActionStepSection, CopyVariableValueActionStepSection, SetVariableValueActionStepSection, GetNextNumberCustomActionStepSection, ApplyChangesActionStepSection, CancelChangesActionStepSection....
    ''' </summary>
    Public MustInherit Class VariableActionStepSection
        Inherits CustomActionStepSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of ExpressionGroupSection, GroupBoxSection, CommandButtonSection, VariableInputSection, TabSection, TabsSection.
    ''' </summary>
    Public MustInherit Class UserInterfaceElementSection
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of ClassificationDefaultValueSection, VariableDefaultValueSection.
    ''' </summary>
    Public MustInherit Class DefaultValueBaseSection
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable Function GetVariable() As VariableSection
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of CsvExportSection, ExcelExportSection, XmlExportSection.
    ''' </summary>
    Public MustInherit Class ExportSection
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Public Overridable ReadOnly Property DefaultFileExtension() As String
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of CustomActionSection, MakeIndependentActionSection.
    ''' </summary>
    Public MustInherit Class CustomActionSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of OnApplyCustomActionReferencesSection, CustomActionReferencesSection.
    ''' </summary>
    Public MustInherit Class CustomActionReferencesSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of ForEachItemCustomActionReferencesSection.
    ''' </summary>
    Public MustInherit Class BatchProfileCustomActionReferencesSection
        Inherits CustomActionReferencesSectionBase

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of NumericRuleSection, TimestampRuleSection.
    ''' </summary>
    Public MustInherit Class NumericRuleSectionBase
        Inherits ClassificationRuleSectionBase

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Public Overridable ReadOnly Property IsStatic As Boolean
            Get
                Return Nothing
            End Get
        End Property
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Protected Overridable Function DetermineIfApplies(ByVal value As String) As Boolean
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of PlatformConnectionSection.
    ''' </summary>
    Public MustInherit Class ConnectionSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of EpdmVaultSection.
    ''' </summary>
    Public MustInherit Class ConnectionBaseSection
        Inherits ConnectionSectionBase

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable ReadOnly Property DragDropBehavior() As DragDropBehavior
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of ConnectionDocumentActionStepSection.
    ''' </summary>
    Public MustInherit Class ConnectionActionStepSection
        Inherits CustomActionStepSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

    End Class

    ''' <summary>
    ''' Base of VariableValidationSection.
    ''' </summary>
    Public MustInherit Class ValidationSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As Xml.Linq.XElement
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of ItemTableSection.
    ''' </summary>
    Public MustInherit Class TableSectionBase
        Inherits UserDefinedProfileSection

        Protected Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub

        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function
        Public Overridable ReadOnly Property DragDropBehavior As DragDropBehavior
            Get
                Return Nothing
            End Get
        End Property
    End Class

End Namespace
