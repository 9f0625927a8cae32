' Describes a format variable type that points at another variable and holds a format expression
' plus a target chosen from a fixed list. The user can neither create nor delete this section.
' GetPotentialValuesFor supplies the choices for FormatTarget, which is marked as a
' multiple-choice property, and defers to the base for every other property.
Namespace SolbeLia.ObveVik
    <CanBeDeletedByUser(False)>
    <CanBeCreatedByUser(False)>
    Public Class FormatVariableTypeSection
        Inherits VariableTypeSection

        Public Sub New(parent As VariableSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Raw stored text of the FormatVariable property; FormatVariable reads the same property
        ''' as a resolved VariableSection.
        ''' </summary>
        Public ReadOnly Property FormatVariableRef As String
            Get
                Return [Property]("FormatVariable").Value
            End Get
        End Property

        <System.ComponentModel.Category("Behavior")>
        Public Property FormatVariable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("FormatVariable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("FormatVariable").TypedValue = value
            End Set
        End Property

        <IsMultipleChoiceProperty>
        <System.ComponentModel.Category("Behavior")>
        Public Property FormatTarget As String
            Get
                Return [Property]("FormatTarget").Value
            End Get
            Set(value As String)
                [Property]("FormatTarget").Value = value
            End Set
        End Property

        <System.ComponentModel.Category("Behavior")>
        <IsEditableProperty>
        Public Property FormatExpression As String
            Get
                Return [Property]("FormatExpression").Value
            End Get
            Set(value As String)
                [Property]("FormatExpression").Value = value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' The property is matched by its reflected name, so renaming FormatTarget without
            ' updating this string makes it fall back to the base choices.
            If prop.PropertyInfo.Name = "FormatTarget" Then
                Return New Object() {"Value", "ValueSource"}
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        Protected Overrides Function CreateElement() As XElement
            Dim xv As XNamespace = "http://schemas.vendor.example/Schemas/VariableDefinition.1.0.0.xsd"
            ' A new element gets a fresh random Id and empty FormatVariableRef and FormatTarget
            ' attributes.
            Dim el = New XElement(xv + "Format", New XAttribute("Id", Guid.NewGuid().ToString()), New XAttribute("FormatVariableRef", ""), New XAttribute("FormatTarget", ""), New XAttribute(XNamespace.Xmlns + "var", xv))
            Return el
        End Function

    End Class
End Namespace
