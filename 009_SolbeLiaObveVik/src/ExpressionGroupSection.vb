' User-interface element that can sit under a tab or a user-interface section, shows its Header as
' display name, and references one variable. It narrows the candidates offered for that variable
' to those whose type is not a format type. During legacy upgrade, it renames numbered default
' headers before the base conversion runs.
Imports System.ComponentModel
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik

Public Class ExpressionGroupSection
    Inherits UserInterfaceElementSection

    Public Sub New( ByVal parent As TabSection , ByVal serializedSection As SerializedProfileSection )
        MyBase.New( parent , serializedSection )
    End Sub

    Friend Sub New( ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New( parent, serializedSection)
    End Sub

    Friend Sub New( ByVal e As XElement )
        MyBase.New( e )
    End Sub

    Public Sub New()
        'for internal use only
    End Sub

    <Category("Behavior"), IsProfileSectionReference()>
    Public Property Variable As VariableSection
        Set( ByVal value As VariableSection )
            Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
        End Set
        Get
            Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
        End Get
    End Property

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    <Category("Behavior"), IsEditableProperty>
    Public Property Header As String
        Set(ByVal Value As String)
            Me.Property("Header").Value = value
        End Set
        Get
            Return Me.Property("Header").Value
        End Get
    End Property

    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Header
        End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
        Return New XElement(
            XNamespace.Get("http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").GetName("ExpressionGroup"), 
            New XAttribute(
            XNamespace.Get("").GetName("Id"), 
             Guid.NewGuid().ToString), 
            New XAttribute(
            XNamespace.Xmlns.GetName("cw"), 
            "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"))
    End Function

    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' Only the Variable property is filtered; every other property gets the base class's list
        ' unchanged.
        If prop.PropertyInfo.Name = "Variable" Then
            ' Candidates come from the whole tree under RootSection, not just this section's
            ' neighbours.
            Dim v = RootSection.FindChildren(Of VariableSection)(Nothing)
            ' Variables whose Type is a FormatVariableTypeSection are dropped. A variable whose
            ' Type is Nothing still passes, because TypeOf on Nothing is False.
            Return v.Where(Function(v1) Not TypeOf v1.Type Is FormatVariableTypeSection)
        End If

        Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Protected Overrides Sub ParseLegacyData()

        ' The legacy element may carry a Header attribute.
        Dim att = Element.Attribute( "Header" )

        If att IsNot Nothing AndAlso Not String.IsNullOrEmpty(att.Value ) Then
            Dim t = "ExpressionGroup"
            ' "ExpressionGroup12" becomes "DynamicGroup12". "ExpressionGroupA" and a bare
            ' "ExpressionGroup" stay unchanged, because IsNumeric rejects "A" and the empty
            ' suffix.
            If att.Value.StartsWith( t ) Then
                Dim dig = att.Value.Substring(t.Length)
                If IsNumeric( dig ) Then
                    att.Value = att.Value.Replace(  t, "DynamicGroup")
                End If
            End If
        End If

        ' Called after the rename, so any base handling of the Header attribute reads the updated
        ' value.
        MyBase.ParseLegacyData()
    End Sub

End Class


End Namespace
