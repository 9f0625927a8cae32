' Defines the profile sections for action steps that work on variables: restoring from a stored
' value, copying to another variable, setting a literal value, taking the next number from a
' generator, and applying or cancelling changes. Each class derives from VariableActionStepSection
' and forwards its three constructors to the base: one takes a parent and serialized data, one
' wraps an existing XML element, and one has no arguments. Each class supplies its own element
' name with a fresh GUID Id, which CreateElement returns when one is requested. Referenced
' sections are read and written by name through TypedProperty, and plain text through Property.
' Each DisplayName is built from the referenced sections, and "(???)" stands in for any reference
' that is not set.
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Friend Class RestoreVariableValueActionStepSection
        Inherits VariableActionStepSection

        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Builds a restore step that matches a copy step. No base constructor is named here, so VB
        ''' calls the parameterless MyBase.New implicitly. The element then takes the copy step's
        ''' Id, so both steps carry the same Id. The copy's TargetVariable becomes the variable that
        ''' this step restores.
        ''' </summary>
        Public Sub New(source As CopyVariableValueActionStepSection)
            Me.Element.@Id = source.Id
            Me.Variable = source.TargetVariable
        End Sub

        ''' <summary>
        ''' A reference to another section rather than a value, stored under the property name
        ''' "StoreSection".
        ''' </summary>
        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property StoreSection As StoreVariableValueActionStepSection
            Get
                Return Me.TypedProperty(Of StoreVariableValueActionStepSection)("StoreSection").TypedValue
            End Get
            Set(value As StoreVariableValueActionStepSection)
                Me.TypedProperty(Of StoreVariableValueActionStepSection)("StoreSection").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' Each call produces a new random GUID, so two elements created this way never share an
        ''' Id.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:RestoreVariableValueActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' Each missing reference is replaced on its own. For example, variable "Total" with no
        ''' store set gives "Restore variable Total from (???)".
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim variableName = "(???)"
                Dim currentVariable As VariableSection = Variable
                If currentVariable IsNot Nothing Then
                    variableName = currentVariable.DisplayName
                End If
                Dim storeName = "(???)"
                Dim store As StoreVariableValueActionStepSection = StoreSection
                If store IsNot Nothing Then
                    storeName = store.DisplayName
                End If
                Return String.Format("Restore variable {0} from {1}", variableName, storeName)
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Variable, inherited from the base class, is the source, and TargetVariable is the
    ''' destination.
    ''' </summary>
    Public Class CopyVariableValueActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        <IsProfileSectionReference>
        <PropertyCategory("GeneralProperties")>
        Public Property TargetVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TargetVariable").TypedValue = value
            End Set
        End Property

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CopyVariableValueActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' For example, source "A" and target "B" give "Copy variable A to B". An unset side shows
        ''' "(???)" instead.
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim variableName = "(???)"
                Dim currentVariable As VariableSection = Variable
                If currentVariable IsNot Nothing Then
                    variableName = currentVariable.DisplayName
                End If
                Dim targetName = "(???)"
                Dim target As VariableSection = TargetVariable
                If target IsNot Nothing Then
                    targetName = target.DisplayName
                End If
                Return String.Format("Copy variable {0} to {1}", variableName, targetName)
            End Get
        End Property
    End Class

    Public Class SetVariableValueActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:SetVariableValueActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' A free-text value kept as a plain string, not as a reference to another section.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Value As String
            Get
                Return Me.Property("Value").Value
            End Get
            Set(value As String)
                Me.Property("Value").Value = value
            End Set
        End Property

        ''' <summary>
        ''' Only the variable falls back to "(???)". String.Format turns a Nothing Value into an
        ''' empty string, so an unset value gives "Set variable X value to ".
        ''' </summary>
        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim result As String
                Dim currentVariable As VariableSection = Variable
                If currentVariable Is Nothing Then
                    result = String.Format("Set variable (???) value to {0}", Value)
                Else
                    result = String.Format("Set variable {0} value to {1}", currentVariable.DisplayName, Value)
                End If
                Return result
            End Get
        End Property
    End Class

    Public Class GetNextNumberCustomActionStepSection
        Inherits VariableActionStepSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' The XML element is named GetNextNumberActionStep, which differs from the class name.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:GetNextNumberActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        ''' <summary>
        ''' A reference to the generator section that supplies the next number.
        ''' </summary>
        <IsProfileSectionReference>
        Public Property NumberGenerator As NumberGeneratorSectionBase
            Get
                Return Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue
            End Get
            Set(value As NumberGeneratorSectionBase)
                Me.TypedProperty(Of NumberGeneratorSectionBase)("NumberGenerator").TypedValue = value
            End Set
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim generatorName = "(???)"
                Dim variableName = "(???)"
                Dim currentVariable As VariableSection = Variable
                If currentVariable IsNot Nothing Then
                    variableName = currentVariable.DisplayName
                End If
                Dim generator As NumberGeneratorSectionBase = Me.NumberGenerator
                If generator IsNot Nothing Then
                    generatorName = generator.DisplayName
                End If
                Return String.Format("Set variable {0} value to new number from {1}", variableName, generatorName)
            End Get
        End Property

    End Class

    Public Class ApplyChangesActionStepSection
        Inherits VariableActionStepSection

        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New
        End Sub

        ''' <summary>
        ''' Apply and Cancel carry no references, so their display names are fixed text.
        ''' </summary>
        Protected Overrides Function CreateElement() As XElement
            Return <cw:ApplyChangesActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Apply Changes"
            End Get
        End Property

    End Class

    Public Class CancelChangesActionStepSection
        Inherits VariableActionStepSection

        Friend Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Return <cw:CancelChangesActionStep Id=<%= System.Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Cancel Changes"
            End Get
        End Property

    End Class

End Namespace
