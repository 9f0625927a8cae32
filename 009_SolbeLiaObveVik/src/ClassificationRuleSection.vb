' Implements a classification rule that holds when another classification, chosen in the
' Classification property, applies to the selection, so classifications can be built from one
' another. The reference is stored as a typed profile-section property. IsStatic and
' ReferencedParameterPaths forward to the referenced classification. AppliesTo hands evaluation to
' that classification after ruling out a missing, detached or self reference.
' GetPotentialValuesFor builds the list an editor offers for the property.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="ClassificationRuleSection"/> and is used as a rule for assigning a <see cref="ProfileSection"/> with Classificaton.
''' </summary>
Public Class ClassificationRuleSection
    Inherits ClassificationRuleSectionBase

#Region "Constructor(s)"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(parent As ClassificationSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(element As XElement)
        MyBase.New(element)
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' With no referenced classification the rule counts as static; otherwise it is as static as
    ''' the classification it points to.
    ''' </summary>
    Public Overrides ReadOnly Property IsStatic As Boolean
        Get
            Dim referencedClassification = Me.Classification

            If referencedClassification Is Nothing Then
                Return True
            End If

            Return referencedClassification.IsStatic
        End Get
    End Property

    Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
        Get
            Dim referencedClassification = Me.Classification
            Dim myClassification = Me.FindParent(Of ClassificationSectionBase)()

            ' Empty when nothing is referenced, or when the rule points at the classification that
            ' contains it, so that classification does not report parameters through itself.
            ' Otherwise the referenced classification resolves the paths.
            If referencedClassification Is Nothing Then
                Return {}
            ElseIf referencedClassification Is myClassification Then
                Return {}
            End If

            Return referencedClassification.ResolveReferencedParameterPaths()
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the referenced <see cref="ClassificationSectionBase"/>.
    ''' </summary>
    ''' <category>Behavior</category>
    ''' <returns>The referenced <see cref="ClassificationSectionBase"/>.</returns>
    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property Classification As ClassificationSectionBase
        Get
            Return TypedProperty(Of ClassificationSectionBase)("Classification").CachedValue
        End Get
        Set(ByVal value As ClassificationSectionBase)
            TypedProperty(Of ClassificationSectionBase)("Classification").TypedValue = value
        End Set
    End Property

#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As XElement
        Return <cw:ClassificationRule Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Public Overrides Function AppliesTo(selection As ISelection, logger As ILogger) As Boolean
        If selection Is Nothing Then
            Using New TraceCategory
                Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
            End Using
            Return False
        ElseIf Classification IsNot Nothing AndAlso Classification.FindParent(Of ClassificationsSection) Is Nothing Then
            Return False
        Else
            Dim referencedClassification = Me.Classification
            Dim myClassification = Me.FindParent(Of ClassificationSectionBase)()

            If referencedClassification Is Nothing Then
                Return False
            ElseIf myClassification Is referencedClassification Then
                'Prevent self referencing
                Return False
            ElseIf referencedClassification.IsParentOf(myClassification) Then
                ' When the referenced classification is an ancestor of the one holding this rule,
                ' the rule holds without evaluating that classification.
                Return True
            Else
                ' Otherwise the result is whatever the referenced classification yields for the
                ' same selection and logger.
                Return referencedClassification.AppliesTo(selection, logger)
            End If
        End If
    End Function

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        If prop.PropertyInfo.Name = "Classification" Then
            Dim classificationsParent = Me.FindParent(Of ClassificationsSection)()
            Dim myClassification = Me.FindParent(Of ClassificationSectionBase)()
            ' Candidates are the classifications under the enclosing ClassificationsSection, minus
            ' those for which IsParentOf(myClassification) is true.
            Dim classifications = classificationsParent.FindChildren(Of ClassificationSectionBase).Where(Function(c) c.IsParentOf(myClassification) = False).ToList
            ' A leading Nothing entry lets the editor clear the reference.
            classifications.Insert(0, Nothing)
            Return classifications
        Else
            Return MyBase.GetPotentialValuesFor(prop)
        End If
    End Function

#End Region

End Class

End Namespace
