' Represents one variable target with a legacy flag, a referenced data column and a value source,
' all stored as typed properties. New instances get an element with a fresh GUID Id and an empty
' CustomProperty child. During legacy parsing, the plain wrapper form is unwrapped. Its Id and
' ColumnRef move onto its first child element. The target is then replaced by the subclass
' matching that child's name, which parses its own legacy data.
Imports System
Imports System.ComponentModel
Imports System.Linq
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik
<CanBeCreatedByUser(False)>
Public Class VariableTargetSection
    Inherits UserDefinedProfileSection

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
    ''' Casts Parent to VariableSection, so it throws InvalidCastException when the parent is
    ''' another section type.
    ''' </summary>
    Public ReadOnly Property ParentVariable As VariableSection
        Get
            Return CType(Me.Parent, VariableSection)
        End Get
    End Property


    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property IsLegacyData As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("ListSettings")>
    Public Property Column As DataColumnSection
        Get
            Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
        End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property ValueSource As VariableValueSource
        Get
            Return Me.TypedProperty(Of VariableValueSource)("ValueSource").TypedValue
        End Get
        Set(value As VariableValueSource)
            Me.TypedProperty(Of VariableValueSource)("ValueSource").TypedValue = value
        End Set
    End Property


    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()

    End Sub

    ''' <summary>
    ''' Both categories map to one page named after this class in lower case, e.g. "Behavior" gives
    ''' ("variabletargetsection.htm", "Behavior"). The type is fixed rather than taken from Me, so
    ''' derived targets get the same page unless they override this.
    ''' </summary>
    Public Overrides Function GetHelpTopic(ByVal groupName As String) As Tuple(Of String, String)
        Select Case groupName
            Case "Behavior", "ListSettings"
                Dim path As String = String.Format("{0}.htm", GetType(VariableTargetSection).Name.ToLowerInvariant())
                Return New Tuple(Of String, String)(path, groupName)
            Case Else
                Return MyBase.GetHelpTopic(groupName)
        End Select
    End Function


    Protected Overrides Function CreateElement() As XElement
        Dim e = <var:VariableTarget Id=<%= Guid.NewGuid.ToString() %> xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"><var:CustomProperty/></var:VariableTarget>
        Return e
    End Function

    ''' <summary>
    ''' Derived targets supply the path; ResolveParameterPathToVariableSections catches the
    ''' NotImplementedException thrown here and skips such targets.
    ''' </summary>
    Public Overridable ReadOnly Property ParameterPath As String
        Get
            Throw New NotImplementedException()
        End Get
    End Property


    Protected Overrides Sub ParseLegacyData()
        ' An instance of any derived target type goes straight to the base. The unwrapping below
        ' therefore runs only for an instance whose type derives directly from
        ' UserDefinedProfileSection.
        If Me.GetType().BaseType IsNot GetType(UserDefinedProfileSection) Then
            MyBase.ParseLegacyData
            Return
        End If
        Dim e As XElement = Element
        Dim columnRef As XAttribute = e.Attribute("ColumnRef")
        ' The wrapper needs a child element and an Id attribute: First throws when there are no
        ' children, and idAttribute.Remove needs a non-Nothing attribute.
        Dim original As XElement = e.Elements().First()
        Dim idAttribute As XAttribute = e.Attribute("Id")
        idAttribute.Remove()
        ' The child's own Id is dropped so that it ends up with only one Id, the wrapper's.
        Dim originalIdAttribute As XAttribute = original.Attribute("Id")
        If originalIdAttribute IsNot Nothing Then
            originalIdAttribute.Remove()
        End If
        original.Add(idAttribute)
        ' An empty or missing ColumnRef is not carried over to the child.
        If columnRef IsNot Nothing AndAlso Not String.IsNullOrEmpty(columnRef.Value) Then
            columnRef.Remove()
            original.Add(columnRef)
        End If
        ' The child leaves the wrapper, so the new target's feature holds the child itself and
        ' not a copy of it.
        original.Remove()
        Dim newTarget As VariableTargetSection = Nothing
        ' Unknown element names match no case, so newTarget stays Nothing and only the base parse
        ' runs.
        Select Case original.Name.LocalName
            Case "TemporaryVariable"
                newTarget = ReplaceWith(Of TemporaryVariableTargetSection)(original)
            Case "EpdmVariable"
                newTarget = ReplaceWith(Of EpdmVariableTargetSection)(original)
            Case "ReferencedVariable"
                newTarget = ReplaceWith(Of ReferencedVariableTargetSection)(original)
            Case "Attribute"
                newTarget = ReplaceWith(Of AttributeVariableTargetSection)(original)
            Case "CustomProperty"
                newTarget = ReplaceWith(Of CustomPropertyVariableTargetSection)(original)
            Case "SummaryInfo"
                newTarget = ReplaceWith(Of SummaryInfoVariableTargetSection)(original)
            Case "SolidWorksMaterialData"
                newTarget = ReplaceWith(Of SolidWorksMaterialDataVariableTargetSection)(original)
            Case "ActivityVariable"
                newTarget = ReplaceWith(Of ActivityVariableTargetSection)(original)
            Case "Setting"
                newTarget = ReplaceWith(Of SettingVariableTargetSection)(original)
            Case Else
        End Select
        ' Unless the subclass overrides this method, this call takes the base-only branch at the
        ' top, so it does not unwrap again.
        If newTarget IsNot Nothing Then
            newTarget.ParseLegacyData()
        End If
        MyBase.ParseLegacyData
    End Sub

End Class
End Namespace
