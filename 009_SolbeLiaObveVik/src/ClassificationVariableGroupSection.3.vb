Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' This class defines a grouping of variables for a classification type.
''' </summary>
''' <remarks>
''' Classifications are used to classify features assigned to profiles (scripts,
''' parameter lists, templates, indexes) when those features are used by documents
''' (parts, assemblies, drawings).
''' </remarks>
<CanBeCreatedByUser(False)>
Public Class ClassificationVariableGroupSection
    Inherits ClassificationVariableSectionBase
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableGroupSection"/>.
    ''' </summary>
    ''' <param name="parent">The profile section into which the <see cref="ClassificationVariableGroupSection"/> will be contained.</param>
    ''' <param name="serializedSection">The section serialized to XML.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableGroupSection"/>.
    ''' </summary>
    ''' <param name="e">The element containing the section.</param>
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
        ' An element read from XML keeps its existing Id. An Id is added only when the element
        ' lacks one, so references to the section stay stable.
        If e.Attribute("Id") Is Nothing Then
            e.SetAttributeValue("Id", Guid.NewGuid.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableGroupSection"/>.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <inheritdoc/>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' With no variable group assigned, the base display name is shown instead of failing
            ' on a null group.
            Dim group = VariableGroup
            If group Is Nothing Then Return MyBase.DisplayName
            Return group.DisplayName
        End Get
    End Property
#Region "property VariableGroup As Variables"
    ''' <summary>
    ''' The variable group containing the variables.
    ''' </summary>
    <IsProfileSectionReference>
    Public Property VariableGroup As VariableGroupSection
        Get
            Return Me.TypedProperty(Of VariableGroupSection)("VariableGroup").TypedValue
        End Get
        Set(Value As VariableGroupSection)
            Me.TypedProperty(Of VariableGroupSection)("VariableGroup").TypedValue = Value
        End Set
    End Property
#End Region
    ''' <summary>
    ''' Behaves exactly like the base. The VariableGroup reference is marked with
    ''' IsProfileSectionReference rather than added here.
    ''' </summary>
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Return MyBase.GetReferences
    End Function
    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As XElement
        ' Every call produces a fresh Guid, so each newly created section gets its own Id. The cw
        ' prefix is declared on the element itself.
        Return New XElement(GetXmlNamespace(cw).GetName("ClassificationVariableGroup"),
                       New XAttribute("Id", Guid.NewGuid.ToString),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
    ''' <inheritdoc/>
    Public Overrides Function GetVariables() As IEnumerable(Of VariableSection)
        ' Callers always get an enumerable. With no group it is an empty array, never Nothing.
        Dim group = VariableGroup
        If group IsNot Nothing Then Return group.Variables
        Return New VariableSection() {}
    End Function
    ''' <inheritdoc/>
    Public Overrides Function HasVariable(ByVal profileSection As VariableSection) As Boolean
        If profileSection Is Nothing Then Return False
        Dim group = VariableGroup
        If group Is Nothing Then Return False
        ' Membership is checked by object identity of the variable's parent. An equal-looking
        ' variable under another group section does not count.
        Return group Is profileSection.Parent
    End Function
    ''' <inheritdoc/>
    Protected Overrides Sub ParseLegacyData()
        ' Base parsing runs before ParentRef is set here. It therefore sees whatever ParentRef the
        ' feature already held.
        MyBase.ParseLegacyData()

        If TypeOf Parent Is ClassificationSectionBase Then
            Dim parentClassification = CType(Parent, ClassificationSectionBase)
            ' The ref points at the parent's ClassificationVariables section, not at the parent
            ' classification itself.
            Dim parentRef = parentClassification.ClassificationVariables.Id
            Dim feature = CreatedByFeature
            ' Sections with no creating feature are left untouched.
            If feature IsNot Nothing Then feature.ParentRef = parentRef
        End If
    End Sub
End Class
''' <summary>
''' This class defines a variable for a classification type.
''' </summary>
''' <remarks>
''' Classifications are used to classify features assigned to profiles (scripts,
''' parameter lists, templates, indexes) when those features are used by documents
''' (parts, assemblies, drawings).
''' </remarks>
<CanBeCreatedByUser(False)>
Public Class ClassificationVariableSection
    Inherits ClassificationVariableSectionBase
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableSection"/>.
    ''' </summary>
    ''' <param name="parent">The profile section into which the <see cref="ClassificationVariableSection"/> will be contained.</param>
    ''' <param name="serializedSection">The section serialized to XML.</param>
    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableSection"/>.
    ''' </summary>
    ''' <param name="e">The element containing the section.</param>
    Friend Sub New(ByVal e As XElement)
        MyBase.New(e)
        If e.Attribute("Id") Is Nothing Then
            e.SetAttributeValue("Id", Guid.NewGuid.ToString)
        End If
    End Sub
    ''' <summary>
    ''' Creates a new <see cref="ClassificationVariableSection"/>.
    ''' </summary>
    Public Sub New()
    End Sub
    ''' <inheritdoc/>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Dim current = Variable
            If current Is Nothing Then Return MyBase.DisplayName
            Return current.DisplayName
        End Get
    End Property
#Region "property Variable As Variable"
    ''' <summary>
    ''' The variable associated with the classification.
    ''' </summary>
    <IsProfileSectionReference>
    Public Property Variable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(Value As VariableSection)
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = Value
        End Set
    End Property
#End Region
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Return MyBase.GetReferences
    End Function
    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(GetXmlNamespace(cw).GetName("ClassificationVariable"),
                       New XAttribute("Id", Guid.NewGuid.ToString),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
    ''' <inheritdoc/>
    Public Overrides Iterator Function GetVariables() As IEnumerable(Of VariableSection)
        Dim prop = Variable
        ' Yields zero or one item. An unassigned variable gives an empty sequence.
        If prop IsNot Nothing Then Yield prop
    End Function
    ''' <inheritdoc/>
    Public Overrides Function HasVariable(ByVal variable As VariableSection) As Boolean
        If variable Is Nothing Then Return False
        Dim current = Me.Variable
        If current Is Nothing Then Return False
        ' Compared by object identity, not by value.
        Return current Is variable
    End Function
    ''' <inheritdoc/>
    Protected Overrides Sub ParseLegacyData()
        ' ParentRef is set before base parsing, so base parsing already sees the new ref.
        If TypeOf Parent Is ClassificationSectionBase Then
            Dim parentClassification = CType(Parent, ClassificationSectionBase)
            Dim parentRef = parentClassification.ClassificationVariables.Id
            Dim feature = CreatedByFeature
            If feature IsNot Nothing Then feature.ParentRef = parentRef
        End If
        MyBase.ParseLegacyData()
    End Sub
End Class
End Namespace
