' ExpressionGroupSection is a user-defined interface element bound to one variable and labelled by
' its header, which also serves as its display name. When a variable is chosen, variables whose
' type is a FormatVariableTypeSection are left out of the offered list. During legacy parsing, a
' header made of "ExpressionGroup" followed by a number is renamed to the "DynamicGroup" form
' before base parsing continues.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class ExpressionGroupSection
    Inherits UserInterfaceElementSection

    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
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
    <PropertyCategory("Behavior")>
    Public Property Variable As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property


    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Header As String
      Get
        Return Me.Property("Header").Value
      End Get
      Set(value As String)
        Me.Property("Header").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
      Get
        Return Me.Header
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:ExpressionGroup Id=<%= Guid.NewGuid().ToString() %>/>
      Return el
    End Function

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If prop.PropertyInfo.Name = "Variable" Then
        ' Searches the whole profile from the root section and filters out variables whose Type is
        ' a FormatVariableTypeSection.
        Return Me.RootSection.FindChildren(Of VariableSection)(Nothing).Where(Function(v) Not TypeOf v.Type Is FormatVariableTypeSection)
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function

    Protected Overrides Sub ParseLegacyData()
      ' The legacy element may lack a Header attribute, in which case no rename is done.
      Dim h = Me.Element.Attribute("Header")
      ' With a missing or empty Header attribute the rename step is skipped and base parsing still
      ' runs.
      If h IsNot Nothing AndAlso Not String.IsNullOrEmpty(h.Value) Then
        Const REP As String = "ExpressionGroup"
        ' Example: "ExpressionGroup3" becomes "DynamicGroup3", while "ExpressionGroupMain" is left
        ' alone because "Main" fails the numeric check.
        If h.Value.StartsWith(REP) AndAlso Expressions.IsNumeric(h.Value.Substring(REP.Length)) Then
          h.Value = h.Value.Replace(REP, "DynamicGroup")
        End If
      End If
      MyBase.ParseLegacyData()
    End Sub

  End Class
End Namespace
