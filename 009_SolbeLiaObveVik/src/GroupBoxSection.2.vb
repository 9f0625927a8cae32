' Defines a user-interface element section that groups inputs under a header, with a flag for
' whether the header is enabled. Legacy parsing turns Variable child elements into
' VariableInputSection children labelled after the header. ToString names the group by its
' enclosing UserInterfaceSection and its header.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
Public Class GroupBoxSection
    Inherits UserInterfaceElementSection

    Public Sub New()
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New(parent As TabSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Returning False marks this as a user-defined section rather than a built-in one.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    <IsEditableProperty>
    <Category("GeneralProperties")>
    Public Property Header As String
        Get
            Return Me.[Property]("Header").Value
        End Get
        Set(value As String)
            Me.[Property]("Header").Value = value
        End Set
    End Property

    <Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property IsHeaderEnabled As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Header
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return <cw:GroupBox Id=<%= Guid.NewGuid.ToString %>
                            xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
               </cw:GroupBox>
    End Function

    Protected Overrides Sub ParseLegacyData()
        ' Only Variable elements in the profile schema namespace are matched; same-named elements
        ' in other namespaces are ignored.
        Dim variableName = XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("Variable")
        ' Header is read at this point, so a group headed "Inputs" labels its converted children
        ' "Inputs Contents".
        ParseLegacyData(Of VariableInputSection)(Me.Element.Elements(variableName), String.Format("{0} Contents", Header), Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Public Overrides Function ToString() As String
        ' Falls back to "?" when no UserInterfaceSection ancestor is found. A group headed
        ' "Options" inside a section named "Edit" gives "Edit / GroupBox Options".
        Dim modeName As String = "?"
        Dim operationModeSection = Me.FindParent(Of UserInterfaceSection)()
        If operationModeSection IsNot Nothing Then modeName = operationModeSection.Name
        Return String.Format("{0} / GroupBox {1}", modeName, Header)
    End Function


End Class
End Namespace
