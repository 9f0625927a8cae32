' Defines a user-interface element section for a group bound to a variable and shown with a
' header. The header is its display name. When offering choices for Variable, it leaves out
' format-type variables. During legacy parsing, it renames numbered headers from the
' "ExpressionGroup" prefix to "DynamicGroup" before the base class runs its own legacy step.
Imports System.ComponentModel
Imports System.Xml.Linq

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Public Class ExpressionGroupSection
    Inherits UserInterfaceElementSection

    Public Sub New(parent As TabSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    <IsProfileSectionReference>
    <Category("Behavior")>
    Public Property Variable As VariableSection
        Get
            Return TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
        Set(value As VariableSection)
            TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Returning False marks this as a user-defined section rather than a built-in one.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    <IsEditableProperty>
    <Category("Behavior")>
    Public Property Header As String
        Get
            Return Me.[Property]("Header").Value
        End Get
        Set(value As String)
            Me.[Property]("Header").Value = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Header
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <cw:ExpressionGroup Id=<%= Guid.NewGuid.ToString %>
                             xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:ExpressionGroup>
    End Function

    ''' <summary>
    ''' The Variable picker offers every VariableSection under the root whose Type is not a
    ''' FormatVariableTypeSection. All other properties fall back to the base class's list.
    ''' </summary>
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        If prop.PropertyInfo.Name = "Variable" Then
            Dim variables = RootSection.FindChildren(Of VariableSection)(Nothing)
            Return variables.Where(Function(v) Not TypeOf v.Type Is FormatVariableTypeSection)
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Protected Overrides Sub ParseLegacyData()
        Dim headerAttr = Me.Element.Attribute("Header")
        ' A missing or empty Header attribute skips the rename entirely.
        If headerAttr IsNot Nothing AndAlso Not String.IsNullOrEmpty(headerAttr.Value) Then
            Dim legacyPrefix = "ExpressionGroup"
            If headerAttr.Value.StartsWith(legacyPrefix) Then
                Dim legacyNum = headerAttr.Value.Substring(legacyPrefix.Length)
                ' Only a purely numeric suffix triggers the rename. "ExpressionGroup3" becomes
                ' "DynamicGroup3", while "ExpressionGroupMain" and a bare "ExpressionGroup" (empty
                ' suffix) stay as they are.
                If IsNumeric(legacyNum) Then
                    headerAttr.Value = headerAttr.Value.Replace(legacyPrefix, "DynamicGroup")
                End If
            End If
        End If
        ' The base step runs after the rewrite, so it already sees the new header value.
        MyBase.ParseLegacyData()
    End Sub


End Class
End Namespace
