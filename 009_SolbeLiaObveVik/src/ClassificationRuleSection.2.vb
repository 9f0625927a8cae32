' Defines a classification rule that defers to another classification. The Classification property
' holds a reference to a ClassificationSectionBase, and IsStatic, ReferencedParameterPaths and
' AppliesTo all forward to it when it is set. AppliesTo only delegates once the referenced
' classification sits under a ClassificationsSection, so a reference that is not placed there
' counts as no match. GetPotentialValuesFor builds the list of choices for that reference from the
' classifications under the rule's own ClassificationsSection.
Imports SolbeLia.Library
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class ClassificationRuleSection
        Inherits ClassificationRuleSectionBase

#Region "Constructors"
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

        Public Overrides ReadOnly Property IsStatic As Boolean
            Get
                Dim classif = Classification

                ' With no referenced classification there is nothing that can vary, so the rule
                ' reports itself as static.
                If classif Is Nothing Then Return True
                Return classif.IsStatic
            End Get
        End Property
        Public Overrides ReadOnly Property ReferencedParameterPaths As IEnumerable(Of String)
            Get
                Dim classif = Classification

                ' An unset reference contributes no parameter paths; otherwise the referenced
                ' classification resolves them.
                If classif Is Nothing Then Return {}
                Return classif.ResolveReferencedParameterPaths
            End Get
        End Property

        <IsProfileSectionReference>
        <PropertyCategory("Behavior")>
        Public Property Classification As ClassificationSectionBase
            Get
                ' The getter reads CachedValue while the setter writes TypedValue. Both use the
                ' property's own name as the key via NameOf.
                Return TypedProperty(Of ClassificationSectionBase)(NameOf(Classification)).CachedValue
            End Get
            Set(value As ClassificationSectionBase)
                TypedProperty(Of ClassificationSectionBase)(NameOf(Classification)).TypedValue = value
            End Set
        End Property

#Region "Create XElement"
        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationRule Id=<%= Guid.NewGuid.ToString %>/>
        End Function
#End Region

#Region "AppliesTo"
        ''' <summary>
        ''' Checks whether the specified selection matches this rule..
        ''' </summary>
        ''' <param name="selection">The selection to check.</param>
        ''' <param name="logger">A logger to be passet to the rules classification.</param>
        ''' <returns>True, if the selected object matches this rule, false otherwise.</returns>
        Public Overrides Function AppliesTo(selection As Interfaces.Cad.ISelection, logger As Interfaces.Application.ILogger) As Boolean
            If selection Is Nothing Then
                ' The warning is written inside a TraceCategory scope, and the Return inside Using
                ' still disposes that scope.
                Using New TraceCategory
                    Trace.TraceWarning("Cannot evaluate rule. Selection is null.")
                    Return False
                End Using
            End If

            ' Because of the null-conditional, an unset Classification also yields Nothing here.
            ' Both an unset reference and one outside any ClassificationsSection therefore return
            ' False.
            If Classification?.FindParent(Of ClassificationsSection)() Is Nothing Then
                Return False
            End If

            ' If defaults to False in case the null-conditional call yields Nothing.
            Dim applies = If(Classification?.AppliesTo(selection, logger), False)

            Return applies
        End Function

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            If prop.PropertyInfo.Name = NameOf(Classification) Then
                ' Expects the rule to sit below a ClassificationsSection. The rule's own parent
                ' classification is removed from the choices, so the rule cannot be pointed back
                ' at the classification that contains it.
                Dim classifications = FindParent(Of ClassificationsSection)()
                Dim parent = FindParent(Of ClassificationSectionBase)()
                Dim list = classifications.FindChildren(Of ClassificationSectionBase).ToList
                ' Nothing at index 0 puts an empty entry first. Except also drops duplicates, and
                ' it removes that empty entry when parent is Nothing. Example: children A, B and C
                ' with parent B give Nothing, A, C.
                list.Insert(0, Nothing)
                Return list.Except({parent})
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function
#End Region

    End Class
End Namespace
