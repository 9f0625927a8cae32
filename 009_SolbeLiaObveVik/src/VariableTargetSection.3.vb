' Base section for the place a variable's value is read from or written to. Its settings are kept
' in typed properties stored by key, and the concrete ParameterPath is left to subclasses. It also
' converts the old format, in which a wrapper element held one inner element naming the target
' kind. In that conversion the wrapper's Id and column reference move onto the inner element,
' which then becomes a section of the matching subclass. The conversion runs only on an instance
' whose runtime type is this class itself, so the converted subclass section parses without
' repeating it.
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Xml
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
Public Class VariableTargetSection
    Inherits UserDefinedProfileSection

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Public Sub New(ByVal e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Casts the owning section: a parent that is not a VariableSection makes the cast throw, and
    ''' no parent gives Nothing.
    ''' </summary>
    Public ReadOnly Property ParentVariable As VariableSection
        Get
            Return CType(Me.Parent, VariableSection)
        End Get
    End Property


    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property IsLegacyData As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsLegacyData").TypedValue
        End Get
        Set(ByVal value As Boolean)
            TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference()>
    <PropertyCategory("ListSettings")>
    Public Property Column As DataColumnSection
        Get
            Return TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(ByVal value As DataColumnSection)
            TypedProperty(Of DataColumnSection)("Column").TypedValue = value
        End Set
    End Property


    <IsEditableProperty()>
    <PropertyCategory("Behavior")>
    Public Property ValueSource As VariableValueSource
        Get
            Return TypedProperty(Of VariableValueSource)("ValueSource").TypedValue
        End Get
        Set(ByVal value As VariableValueSource)
            TypedProperty(Of VariableValueSource)("ValueSource").TypedValue = value
        End Set
    End Property


    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
    End Sub

    Public Overrides Function GetHelpTopic(ByVal groupName As String) As Tuple(Of String, String)
        ' The file name comes from this base type, not the runtime type, so every subclass shares
        ' variabletargetsection.htm for the Behavior and ListSettings groups; other groups go to
        ' the base lookup.
        Select Case groupName
            Case "Behavior", "ListSettings"
                Dim helpTopicFileName As String = String.Format("{0}.htm", GetType(VariableTargetSection).Name.ToLowerInvariant())
                Return New Tuple(Of String, String)(helpTopicFileName, groupName)
            Case Else
                Return MyBase.GetHelpTopic(groupName)
        End Select
    End Function

    Protected Overrides Function CreateElement() As XElement
        ' The default element is a wrapper with a fresh GUID Id holding an empty CustomProperty
        ' child, the same shape the legacy conversion below unpacks.
        Dim e As XElement = <var:VariableTarget Id=<%= Guid.NewGuid().ToString() %>>
                                <var:CustomProperty/>
                            </var:VariableTarget>

        Return e
    End Function

    ''' <summary>
    ''' Subclasses supply the path; reading it on a plain instance throws NotImplementedException,
    ''' which ResolveParameterPathToVariableSections catches and skips.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterPath As String
        Get
            Throw New NotImplementedException()
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        ' A subclass's direct base is not UserDefinedProfileSection, so only a plain
        ' VariableTargetSection runs the conversion; for a subclass that does not override this
        ' method, the converted section's call below takes this branch.
        If Me.GetType().BaseType IsNot GetType(UserDefinedProfileSection) Then
            MyBase.ParseLegacyData()
            Return
        End If

        Dim columnRef As XAttribute = Element.Attribute("ColumnRef")
        ' The wrapper must have at least one child element and an Id attribute, otherwise First or
        ' Remove throws.
        Dim legacyTargetElement As XElement = Element.Elements().First

        Dim legacyValueSourceId As XAttribute = Element.Attribute("Id")
        ' The wrapper's Id replaces any Id on the inner element, so the converted section keeps
        ' the wrapper's identity.
        legacyValueSourceId.Remove()

        Dim legacyTargetElementId As XAttribute = legacyTargetElement.Attribute("Id")

        If legacyTargetElementId IsNot Nothing Then
            legacyTargetElementId.Remove()
        End If

        legacyTargetElement.Add(legacyValueSourceId)

        ' A missing or empty ColumnRef stays on the wrapper and is not carried over.
        If columnRef IsNot Nothing AndAlso Not String.IsNullOrEmpty(columnRef.Value) Then
            columnRef.Remove()
            legacyTargetElement.Add(columnRef)
        End If

        ' The inner element leaves the wrapper, so the converted section's feature holds the
        ' element itself and not a copy of it.
        legacyTargetElement.Remove()
        Dim convertedValueTarget As VariableTargetSection = Nothing

        ' An unrecognised element name creates no subclass section, and only the base parse
        ' follows.
        Select Case legacyTargetElement.Name.LocalName
            Case "TemporaryVariable"
                convertedValueTarget = ReplaceWith(Of TemporaryVariableTargetSection)(legacyTargetElement)
            Case "EpdmVariable"
                convertedValueTarget = ReplaceWith(Of EpdmVariableTargetSection)(legacyTargetElement)
            Case "ReferencedVariable"
                convertedValueTarget = ReplaceWith(Of ReferencedVariableTargetSection)(legacyTargetElement)
            Case "Attribute"
                convertedValueTarget = ReplaceWith(Of AttributeVariableTargetSection)(legacyTargetElement)
            Case "CustomProperty"
                convertedValueTarget = ReplaceWith(Of CustomPropertyVariableTargetSection)(legacyTargetElement)
            Case "SummaryInfo"
                convertedValueTarget = ReplaceWith(Of SummaryInfoVariableTargetSection)(legacyTargetElement)
            Case "SolidWorksMaterialData"
                convertedValueTarget = ReplaceWith(Of SolidWorksMaterialDataVariableTargetSection)(legacyTargetElement)
            Case "ActivityVariable"
                convertedValueTarget = ReplaceWith(Of ActivityVariableTargetSection)(legacyTargetElement)
            Case "Setting"
                convertedValueTarget = ReplaceWith(Of SettingVariableTargetSection)(legacyTargetElement)
        End Select

        If convertedValueTarget IsNot Nothing Then
            convertedValueTarget.ParseLegacyData()
        End If

        MyBase.ParseLegacyData()
    End Sub

End Class
End Namespace
