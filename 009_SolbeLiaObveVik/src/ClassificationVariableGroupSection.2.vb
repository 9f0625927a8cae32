' Defines a classification variable entry that exposes the variables of a referenced
' VariableGroupSection instead of holding its own. GetVariables, HasVariable and DisplayName all
' read the VariableGroup reference, falling back to empty results or the base name when it is
' unset. The XElement constructor gives an element without an Id a fresh GUID. ParseLegacyData
' links the feature that created this section to the Id of the parent classification's variables
' section.
Imports <xmlns:cw="http://www.schemas.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    <CanBeCreatedByUser(False)>
    Public Class ClassificationVariableGroupSection
        Inherits ClassificationVariableSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
            ' Only a missing Id is filled in; an Id already present in the XML is left unchanged.
            If e.Attribute(NameOf(Id)) Is Nothing Then e.@Id = Guid.NewGuid.ToString
        End Sub
        Public Sub New()
            MyBase.New()
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Dim group = VariableGroup
                If group Is Nothing Then Return MyBase.DisplayName

                Return group.DisplayName
            End Get
        End Property

        <IsProfileSectionReference>
        Public Property VariableGroup As VariableGroupSection
            Get
                Return TypedProperty(Of VariableGroupSection)(NameOf(
                    VariableGroup)).TypedValue
            End Get
            Set(value As VariableGroupSection)
                TypedProperty(Of VariableGroupSection)(NameOf(VariableGroup)).TypedValue = value
            End Set
        End Property
        Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
            Return MyBase.GetReferences()
        End Function
        Protected Overrides Function CreateElement() As XElement
            Return <cw:ClassificationVariableGroup Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides Function GetVariables() As IEnumerable(Of VariableSection)
            Dim group = VariableGroup
            If group Is Nothing Then Return {}
            Return group.Variables
        End Function
        Public Overrides Function HasVariable(profileSection As VariableSection) As Boolean
            If profileSection Is Nothing Then Return False
            Dim group = VariableGroup
            If group Is Nothing Then Return False
            ' Membership is by object reference: a variable counts only when its direct Parent is
            ' the referenced group itself.
            Return group Is profileSection.Parent
        End Function

        Protected Overrides Sub ParseLegacyData()
            MyBase.ParseLegacyData()

            If TypeOf Parent Is ClassificationSectionBase Then
                ' Runs after the base parsing. The parent's ClassificationVariables is cast to
                ' BuiltinProfileSection, and its Id becomes the feature's ParentRef. Parents that
                ' are not a ClassificationSectionBase leave the feature untouched.
                Dim parentRef = CType(CType(Parent, ClassificationSectionBase).ClassificationVariables, Global.SolbeLia.ObveVik.BuiltinProfileSection).Id
                Dim feature = Me.CreatedByFeature
                If feature IsNot Nothing Then feature.ParentRef = parentRef
            End If
        End Sub
    End Class
End Namespace
