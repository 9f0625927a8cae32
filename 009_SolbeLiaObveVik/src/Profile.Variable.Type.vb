' Base section for a variable's type definition, placed directly under a VariableSection. A new
' element wraps a single-line Text type inside a VariableType element. ParseLegacyData migrates
' older data in which the outer element carried the Id. It moves that Id onto the first child and
' replaces this section with the concrete subclass chosen by the child's local name. That subclass
' then runs its own legacy parsing.
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
    <CanBeCreatedByUser(False), CanBeDeletedByUser(False)>
    Partial Public Class VariableTypeSection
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
        Protected Overrides Sub ParseLegacyData()
            ' Only an instance whose direct base type is UserDefinedProfileSection, meaning the
            ' plain VariableTypeSection, runs the migration. Subclasses such as
            ' ToggleVariableTypeSection defer to the base implementation, so the
            ' vt.ParseLegacyData call below does not repeat the migration.
            If Not Me.GetType().BaseType Is GetType(UserDefinedProfileSection) Then
                MyBase.ParseLegacyData()
                Exit Sub
            End If

            ' Legacy user defined profile sections use the Id attribute of the outer element to track the nested elements
            ' For meta section we need to transport the Id to the first child element

            Dim e = Me.Element
            ' Assumes the outer element has at least one child and an Id attribute; First throws
            ' on an element with no children.
            Dim child = e.Elements.First
            Dim oldIdAttr = e.Attribute("Id")
            ' Removing the attribute first takes the Id off the outer element, so the child alone
            ' carries it.
            oldIdAttr.Remove()
            child.Add(oldIdAttr)
            Dim vt As VariableTypeSection = Nothing
            Select Case child.Name.LocalName
                Case "Color"
                    vt = Me.ReplaceWith(Of ColorVariableTypeSection)(child)
                Case "Command"
                    vt = Me.ReplaceWith(Of CommandVariableTypeSection)(child)
                Case "DateTime"
                    vt = Me.ReplaceWith(Of DateVariableTypeSection)(child)
                Case "DimensionLink"
                    vt = Me.ReplaceWith(Of DimensionLinkVariableTypeSection)(child)
                Case "Format"
                    vt = Me.ReplaceWith(Of FormatVariableTypeSection)(child)
                Case "List"
                    vt = Me.ReplaceWith(Of ListVariableTypeSection)(child)
                Case "Material"
                    vt = Me.ReplaceWith(Of MaterialVariableTypeSection)(child)
                Case "NumberSequence"
                    vt = Me.ReplaceWith(Of NumberSequenceVariableTypeSection)(child)
                Case "Selector"
                    vt = Me.ReplaceWith(Of SelectorVariableTypeSection)(child)
                Case "Text"
                    vt = Me.ReplaceWith(Of TextVariableTypeSection)(child)
                Case "Toggle"
                    vt = Me.ReplaceWith(Of ToggleVariableTypeSection)(child)
                Case "User"
                    vt = Me.ReplaceWith(Of UserVariableTypeSection)(child)
            End Select

            ' An unrecognised child name leaves vt as Nothing: debug builds assert, and release
            ' builds skip further parsing. For a "Toggle" child, vt is a
            ' ToggleVariableTypeSection, whose ParseLegacyData goes straight to the base
            ' implementation.
            Debug.Assert(vt IsNot Nothing, $"Missing variable type {child.Name.LocalName }")
            If vt IsNot Nothing Then vt.ParseLegacyData()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            Dim e = <var:VariableType Id=<%= Guid.NewGuid.ToString %>>
                        <var:Text IsMultiline=<%= False.ToString(Globalization.CultureInfo.InvariantCulture) %> Lines="1"/>
                    </var:VariableType>
            Return e
        End Function

        Public ReadOnly Property Variable As VariableSection
            Get
                ' Returns the parent section typed as VariableSection, since a type section sits
                ' directly under its variable.
                Return Me.Parent
            End Get
        End Property
    End Class
End Namespace
