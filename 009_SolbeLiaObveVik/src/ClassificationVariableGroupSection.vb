' Links a classification's variables to a shared VariableGroupSection, held as a typed section
' reference. DisplayName, GetVariables and HasVariable all read through that reference. While no
' group is set they fall back to the base name, an empty sequence or False. Legacy parsing points
' the creating feature at the parent classification's variables section.
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

''' <summary>
''' Represents a <see cref="ClassificationVariableGroupSection"/> profile section
''' </summary>
<CanBeCreatedByUser(False)>
Public Class ClassificationVariableGroupSection
    Inherits ClassificationVariableSectionBase

#Region "Constructor(s)"

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)

        ' Elements loaded from XML without an Id get a fresh GUID, so the section still has an
        ' identifier.
        If e.Attribute("Id") Is Nothing Then
            e.@Id = Guid.NewGuid.ToString
        End If
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Shows the referenced group's name while one is set, so the entry reads like the group it
    ''' stands for.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Dim vg As VariableGroupSection = VariableGroup
            If vg Is Nothing Then
                Return MyBase.DisplayName
            Else
                Return vg.DisplayName
            End If
        End Get
    End Property

    <IsProfileSectionReference>
    Public Property VariableGroup As VariableGroupSection
        Get
            Return TypedProperty(Of VariableGroupSection)("VariableGroup").TypedValue
        End Get
        Set(ByVal value As VariableGroupSection)
            TypedProperty(Of VariableGroupSection)("VariableGroup").TypedValue = value
        End Set
    End Property

#End Region

#Region "Method(s)"

    ''' <summary>
    ''' Adds nothing to the base class's reference list.
    ''' </summary>
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Return MyBase.GetReferences()
    End Function

    Protected Overrides Function CreateElement() As XElement
        Return <cw:ClassificationVariableGroup Id=<%= Guid.NewGuid.ToString %>/>
    End Function

    Public Overrides Function GetVariables() As IEnumerable(Of VariableSection)
        Dim vg As VariableGroupSection = Me.VariableGroup
        If vg Is Nothing Then
            Return {}
        End If
        Return vg.Variables
    End Function

    Public Overrides Function HasVariable(profileSection As VariableSection) As Boolean
        If profileSection Is Nothing Then Return False
        Dim vg As VariableGroupSection = Me.VariableGroup
        If vg Is Nothing Then Return False
        ' A variable belongs here only when its direct parent is the referenced group itself,
        ' compared by reference rather than by value.
        Return vg Is profileSection.Parent
    End Function

    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()

        ' The creating feature is re-parented only under a classification. parentID is the Id of
        ' that classification's ClassificationVariables section, which the DirectCast requires to
        ' be a BuiltinProfileSection.
        If TypeOf Me.Parent Is ClassificationSectionBase Then
            Dim parentID As String = DirectCast(DirectCast(Parent, ClassificationSectionBase).ClassificationVariables, BuiltinProfileSection).Id
            Dim feature = Me.CreatedByFeature
            If feature IsNot Nothing Then
                feature.ParentRef = parentID
            End If
        End If
    End Sub

#End Region

End Class

End Namespace
