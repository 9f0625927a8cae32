Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class XmlElementSectionBase

        ''' <summary>
        ''' The element a new section starts with; Nothing where the type has none of its own.
        ''' </summary>
        Protected Overridable Function CreateElement() As XElement
            Return Nothing
        End Function

    End Class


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

        Public Property FileNameDefinitionRef As String
            Get
                Return Me.[Property]("FileNameDefinition").Value
            End Get
            Set(value As String)
                Me.[Property]("FileNameDefinition").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The directory name definition the documents of this classification are placed by.
        ''' </summary>
        <IsProfileSectionReference()> Public Property DirectoryNameDefinition As DirectoryNameDefinitionSection
            Get
                Return Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
            End Get
            Set(value As DirectoryNameDefinitionSection)
                Me.TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
            End Set
        End Property

        Public Property DirectoryNameDefinitionRef As String
            Get
                Return Me.[Property]("DirectoryNameDefinition").Value
            End Get
            Set(value As String)
                Me.[Property]("DirectoryNameDefinition").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The names of the classifications from the top one down to this one, for example
        ''' "Parts/Sheet metal".
        ''' </summary>
        Public ReadOnly Property FullDisplayName As String
            Get
                Dim parentClassification = TryCast(Parent, ClassificationSectionBase)
                If parentClassification Is Nothing Then Return DisplayName
                Return parentClassification.FullDisplayName & "/" & DisplayName
            End Get
        End Property

        ''' <summary>
        ''' True when one of the classification's variables is the variable.
        ''' </summary>
        Public Function IsVariableInUse(variable As VariableSection) As Boolean
            Return ClassificationVariables IsNot Nothing AndAlso
                ClassificationVariables.Children.OfType(Of ClassificationVariableSection)().Any(Function(c) c.Variable Is variable)
        End Function

        Public MustOverride Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean

        ''' <summary>
        ''' The parameter paths that evaluating this classification reads: a derived classification
        ''' is evaluated after its parent, so the parent's paths come first.
        ''' </summary>
        Public Overridable Function ResolveReferencedParameterPaths() As List(Of String)
            Dim parentClassification = TryCast(Parent, ClassificationSectionBase)
            If parentClassification Is Nothing Then Return New List(Of String)
            Return parentClassification.ResolveReferencedParameterPaths()
        End Function

        ''' <summary>
        ''' True when the result does not depend on variable values; a derived classification is
        ''' static only if its parent is.
        ''' </summary>
        Public Overridable ReadOnly Property IsStatic As Boolean
            Get
                Dim parentClassification = TryCast(Parent, ClassificationSectionBase)
                Return parentClassification Is Nothing OrElse parentClassification.IsStatic
            End Get
        End Property

        Public Overridable ReadOnly Property ClassificationBitmask As Interfaces.Cad.ClassificationBitmask
            Get
                Return Interfaces.Cad.ClassificationBitmask.Undefined
            End Get
        End Property

        ''' <summary>
        ''' The file formats documents of this classification can be exported to; derived
        ''' classifications append theirs to this list.
        ''' </summary>
        Public Overridable Function ValidFileExportFormats() As IEnumerable(Of FileFormat)
            Return New List(Of FileFormat)
        End Function

        ''' <summary>
        ''' The classification whose export formats apply to this one.
        ''' </summary>
        Public Overridable ReadOnly Property ClassificationForExportFormats As ClassificationSectionBase
            Get
                Return Me
            End Get
        End Property

        ''' <summary>
        ''' The variable definitions this classification adds (its own, not its parent's).
        ''' </summary>
        Public ReadOnly Property Variables As IEnumerable(Of ClassificationVariableSectionBase)
            Get
                If _classificationVariables Is Nothing Then Return New ClassificationVariableSectionBase() {}
                Return _classificationVariables.FindImmediateChildren(Of ClassificationVariableSectionBase)(Nothing)
            End Get
        End Property

        Private _classificationVariables As ClassificationVariablesSection
        Private _variableValidations As ClassificationVariableValidationsSection
        Private _classificationDefaultValues As ClassificationDefaultValuesSection

        Public ReadOnly Property ClassificationVariables As ClassificationVariablesSection
            Get
                Return _classificationVariables
            End Get
        End Property

        Public ReadOnly Property VariableValidations As ClassificationVariableValidationsSection
            Get
                Return _variableValidations
            End Get
        End Property

        Public ReadOnly Property ClassificationDefaultValues As ClassificationDefaultValuesSection
            Get
                Return _classificationDefaultValues
            End Get
        End Property

        ''' <summary>
        ''' The builtin Variables, Validations and Default Values sections of the classification.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            _classificationVariables = AddChild(Of ClassificationVariablesSection)(Nothing, Nothing, Nothing)
            _variableValidations = AddChild(Of ClassificationVariableValidationsSection)(Nothing, Nothing, Nothing)
            _classificationDefaultValues = AddChild(Of ClassificationDefaultValuesSection)(Nothing, Nothing, Nothing)
        End Sub

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        ''' <summary>
        ''' The file name rule for documents of this classification.
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory("FileNaming")>
        Public Property FileNameDefinition As FileNameDefinitionSection
            Get
                Return TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
            End Get
            Set(value As FileNameDefinitionSection)
                TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' A logger that drops everything, for evaluations nobody reads the trace of.
        ''' </summary>
        Public NotInheritable Class DummyLogger
            Implements Interfaces.Application.ILogger

            Public Shared ReadOnly Property Instance As New DummyLogger

            Private Sub New()
            End Sub

            Public Sub LogInformation(message As String, ParamArray args() As Object) Implements Interfaces.Application.ILogger.LogInformation
            End Sub

            Public Sub LogWarning(message As String, ParamArray args() As Object) Implements Interfaces.Application.ILogger.LogWarning
            End Sub

            Public Sub LogVerbose(message As String, ParamArray args() As Object) Implements Interfaces.Application.ILogger.LogVerbose
            End Sub

            Public Sub LogError(message As String, ParamArray args() As Object) Implements Interfaces.Application.ILogger.LogError
            End Sub
        End Class

        ''' <summary>
        ''' The variables of this classification and of the classifications it derives from.
        ''' </summary>
        Public Function ResolveReferencedVariables() As IEnumerable(Of VariableSection)
            Dim own = Variables.SelectMany(Function(c) c.GetVariables())
            Dim parentClassification = TryCast(Parent, ClassificationSectionBase)
            If parentClassification Is Nothing Then Return own.Distinct().ToList()
            Return parentClassification.ResolveReferencedVariables().Concat(own).Distinct().ToList()
        End Function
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
        Protected MustOverride Overrides Function CreateElement() As XElement
        Public MustOverride Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection, logger As SolbeLia.Interfaces.Application.ILogger) As Boolean

        ''' <summary>
        ''' Inverts the rule's result where the classification combines its rules.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property NotOperator As Boolean
            Get
                Return TypedProperty(Of Boolean)("NotOperator").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("NotOperator").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Tests the selection's parent instead of the selection.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property UseParent As Boolean
            Get
                Return TypedProperty(Of Boolean)("UseParent").CachedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("UseParent").TypedValue = value
            End Set
        End Property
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


        ''' <summary>
        ''' The variable the step works on.
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property Variable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Where the variable's value is read from and written to while the step runs.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ValueSource As Activities.Api.VariableValueSource
            Get
                Return TypedProperty(Of Activities.Api.VariableValueSource)("ValueSource").TypedValue
            End Get
            Set(value As Activities.Api.VariableValueSource)
                TypedProperty(Of Activities.Api.VariableValueSource)("ValueSource").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Runs the step after the documents are saved instead of before.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property RunAsPostProcessStep As Boolean
            Get
                Return TypedProperty(Of Boolean)("RunAsPostProcessStep").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("RunAsPostProcessStep").TypedValue = value
            End Set
        End Property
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

        ''' <summary>
        ''' The extension a file name without one gets, for example ".csv".
        ''' </summary>
        Public MustOverride ReadOnly Property DefaultFileExtension() As String

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("TargetDirectory")>
        Public Property TargetDirectory As String
            Get
                Return [Property]("TargetDirectory").Value
            End Get
            Set(value As String)
                [Property]("TargetDirectory").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("FileNaming")>
        Public Property FileName As String
            Get
                Return [Property]("FileName").Value
            End Get
            Set(value As String)
                [Property]("FileName").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("FileNaming")>
        Public Property FileNameSource As FileNameSource
            Get
                Return TypedProperty(Of FileNameSource)("FileNameSource").TypedValue
            End Get
            Set(value As FileNameSource)
                TypedProperty(Of FileNameSource)("FileNameSource").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("FileNaming")>
        Public Property FileNameDefinition As FileNameDefinitionSection
            Get
                Return TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue
            End Get
            Set(value As FileNameDefinitionSection)
                TypedProperty(Of FileNameDefinitionSection)("FileNameDefinition").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("TargetDirectory")>
        Public Property DirectoryNameDefinition As DirectoryNameDefinitionSection
            Get
                Return TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue
            End Get
            Set(value As DirectoryNameDefinitionSection)
                TypedProperty(Of DirectoryNameDefinitionSection)("DirectoryNameDefinition").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("FileNaming")>
        Public Property PromptForFileName As Boolean
            Get
                Return TypedProperty(Of Boolean)("PromptForFileName").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("PromptForFileName").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExportTopLevelOnly As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExportTopLevelOnly").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExportRowsSeparately As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExportRowsSeparately").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExportRowsSeparately").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property ExportAllVariables As Boolean
            Get
                Return TypedProperty(Of Boolean)("ExportAllVariables").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("ExportAllVariables").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property DisableOnError As Boolean
            Get
                Return TypedProperty(Of Boolean)("DisableOnError").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("DisableOnError").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property NoStructure As Boolean
            Get
                Return TypedProperty(Of Boolean)("NoStructure").TypedValue
            End Get
            Set(value As Boolean)
                TypedProperty(Of Boolean)("NoStructure").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property DecimalSeparator As String
            Get
                Return [Property]("DecimalSeparator").Value
            End Get
            Set(value As String)
                [Property]("DecimalSeparator").Value = value
            End Set
        End Property

        <IsActivityReference("OnCommand")>
        <PropertyCategory("Callbacks")>
        Public Property PreProcessActivity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("PreProcessActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("PreProcessActivity").TypedValue = value
            End Set
        End Property

        <IsActivityReference("OnCommand")>
        <PropertyCategory("Callbacks")>
        Public Property PostProcessActivity As ActivitySection
            Get
                Return TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue
            End Get
            Set(value As ActivitySection)
                TypedProperty(Of ActivitySection)("PostProcessActivity").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Callbacks")>
        Public Property PostExecutionCommand As String
            Get
                Return [Property]("PostExecutionCommand").Value
            End Get
            Set(value As String)
                [Property]("PostExecutionCommand").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Callbacks")>
        Public Property PostExecutionCommandArguments As String
            Get
                Return [Property]("PostExecutionCommandArguments").Value
            End Get
            Set(value As String)
                [Property]("PostExecutionCommandArguments").Value = value
            End Set
        End Property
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


        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property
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

        Public Enum NumericRuleOperator
            LessThan
            GreaterThan
            Equals
        End Enum

        ''' <summary>
        ''' The variable whose value the rule compares.
        ''' </summary>
        <PropertyCategory("Behavior")>
        <IsProfileSectionReference>
        Public Property Variable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("Variable").CachedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property [Operator] As NumericRuleOperator
            Get
                Return TypedProperty(Of NumericRuleOperator)("Operator").CachedValue
            End Get
            Set(value As NumericRuleOperator)
                TypedProperty(Of NumericRuleOperator)("Operator").TypedValue = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("Behavior")>
        Public Property Value As String
            Get
                Return [Property]("Value").CachedValue
            End Get
            Set(value As String)
                [Property]("Value").Value = value
            End Set
        End Property

        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Dim v = Me.Variable
                If v Is Nothing Then Return {}
                Return v.ResolveValueSources().Select(Function(vt) vt.ParameterPath)
            End Get
        End Property

        ''' <summary>
        ''' Compares the variable's value in the selection; no selection or no variable fails the rule.
        ''' </summary>
        Public Overrides Function AppliesTo(selection As SolbeLia.Interfaces.Cad.ISelection, logger As SolbeLia.Interfaces.Application.ILogger) As Boolean
            logger.LogVerbose("Evaluating {0}, operator = {1}, notOperator = {2}", TypeName, [Operator], NotOperator)
            Dim v = Me.Variable
            If selection Is Nothing OrElse v Is Nothing Then Return False
            Dim variableValue = If(selection.VariableValue(v.Id), "")
            Dim result = DetermineIfApplies(variableValue)
            logger.LogVerbose("Rule value = {0}, Variable value = {1}, result = {2}", Value, variableValue, result)
            Return result
        End Function

        Protected MustOverride Function DetermineIfApplies(ByVal value As String) As Boolean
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


        ''' <summary>
        ''' The connection (vault, platform) the step works through.
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property Connection As ConnectionSectionBase
            Get
                Return TypedProperty(Of ConnectionSectionBase)("Connection").TypedValue
            End Get
            Set(value As ConnectionSectionBase)
                TypedProperty(Of ConnectionSectionBase)("Connection").TypedValue = value
            End Set
        End Property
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


        ''' <summary>
        ''' How serious a value that fails the validation is; Error unless set.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("Validation")>
        Public Property Level As ValidationLevel
            Get
                If String.IsNullOrEmpty([Property]("Level").Value) Then Return ValidationLevel.Error
                Return TypedProperty(Of ValidationLevel)("Level").TypedValue
            End Get
            Set(value As ValidationLevel)
                TypedProperty(Of ValidationLevel)("Level").TypedValue = value
            End Set
        End Property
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

        Private _columns As TableColumnsSection
        Private _tableItems As TableItemDefinitionsSection
        Private _tableItemReferences As TableItemReferencesSection
        Private _validations As TableItemValidationsSection
        Private _commands As TableCommandsSection
        Private _exports As TableExportsSection

        Public ReadOnly Property Columns As TableColumnsSection
            Get
                Return _columns
            End Get
        End Property

        ''' <summary>
        ''' The item definitions: which classification makes an item of the table, with what values.
        ''' </summary>
        Public ReadOnly Property TableItems As TableItemDefinitionsSection
            Get
                Return _tableItems
            End Get
        End Property

        Public ReadOnly Property TableItemReferences As TableItemReferencesSection
            Get
                Return _tableItemReferences
            End Get
        End Property

        Public ReadOnly Property Validations As TableItemValidationsSection
            Get
                Return _validations
            End Get
        End Property

        Public ReadOnly Property Commands As TableCommandsSection
            Get
                Return _commands
            End Get
        End Property

        Public ReadOnly Property Exports As TableExportsSection
            Get
                Return _exports
            End Get
        End Property

        ''' <summary>
        ''' The builtin sections of the table: columns, item definitions, references, validations,
        ''' commands and exports.
        ''' </summary>
        Public Overrides Sub CreateChildren()
            _columns = AddChild(Of TableColumnsSection)(Element.Elements(XName.Get("Columns", ProfileXmlSchemas.Xmlns)))
            _tableItems = AddChild(Of TableItemDefinitionsSection)(Element.Elements(XName.Get("TableItems", ProfileXmlSchemas.Xmlns)))
            _tableItemReferences = AddChild(Of TableItemReferencesSection)(Element.Elements(XName.Get("TableItemReferences", ProfileXmlSchemas.Xmlns)))
            _validations = AddChild(Of TableItemValidationsSection)(Element.Elements(XName.Get("TableItemValidations", ProfileXmlSchemas.Xmlns)))
            _commands = AddChild(Of TableCommandsSection)(Element.Elements(XName.Get("Commands", ProfileXmlSchemas.Xmlns)))
            _exports = AddChild(Of TableExportsSection)(Element.Elements(XName.Get("Exports", ProfileXmlSchemas.Xmlns)))
            MyBase.CreateChildren()
        End Sub

    End Class

End Namespace
