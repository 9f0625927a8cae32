' Defines profile sections backed by XML elements for a variable's default value, the
' project-variables container, single project variables, and variable validations with
' classification and table-item variants. Each class passes its constructor arguments to its base
' and overrides CreateElement to build its own XML element, mostly with a fresh GUID as Id. The
' default-value and validation sections call the base CreateChildren and then parse the first
' child element into a type object kept in a field, which DisplayName reads. GetVariable on
' validations finds the validated variable from an explicit reference, a classification variable
' or the nearest enclosing VariableSection.
Imports System.Xml.Linq
Imports SolbeLia.Library.Xml
Imports System.Collections.Generic
Imports System.Linq
Imports SolbeLia.ObveVik.Api
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Public Class VariableDefaultValueSection
        Inherits DefaultValueBaseSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New()
        End Sub


        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            ' Only the first child element is parsed, and Elements().First() throws
            ' InvalidOperationException when there is no child, so the element must hold at least
            ' one child, as the one built in CreateElement does.
            _defaultValueType = DefaultValueType.Parse(Me, Element.Elements().First())
        End Sub


        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Falls back to "Undefined" while _defaultValueType is still Nothing, for example
                ' before CreateChildren has run.
                If _defaultValueType Is Nothing Then
                    Return "Undefined"
                End If
                Return _defaultValueType.DisplayName
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' A new element gets a fresh GUID string as Id and exactly one TextDefaultValue child,
            ' so CreateChildren has a first child to parse.
            Dim e As XElement = <var:VariableDefaultValue Id=<%= Guid.NewGuid().ToString() %>>
                                    <var:TextDefaultValue Value=""/>
                                </var:VariableDefaultValue>
            Return e
        End Function

        Public Overrides Function GetVariable() As VariableSection
            ' TryCast gives Nothing instead of throwing when the parent is not a VariableSection.
            Return TryCast(Parent, VariableSection)
        End Function
    End Class

    Public Class ProjectVariablesSection
        Inherits BuiltinProfileSection

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
        End Sub

        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Project variables"
            End Get
        End Property

        Protected Overrides Function CreateElement() As XElement
            ' Unlike the other sections in this file, this element gets no Id attribute.
            Dim e = <cw:ProjectVariables/>
            Return e
        End Function

    End Class

    Public Class ProjectVariableSection
        Inherits VariableInputSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Public Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Gets a fresh GUID Id and no child elements.
            Dim validation = <cw:ProjectVariable Id=<%= Guid.NewGuid().ToString() %>/>
            Return validation
        End Function
    End Class

    Public Class VariableValidationSection
        Inherits ValidationSectionBase

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Protected Sub New()
        End Sub


        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            ' As with default values, only the first child is parsed, and First() throws if the
            ' element has no children.
            _validationType = VariableValidationType.Parse(Me, Element.Elements().First())
        End Sub


        <PropertyCategory("Validation Type")>
        Public Property Type As VariableValidationType
            Get
                Return _validationType
            End Get
            Set(value As VariableValidationType)
                ' Removes every existing child before adding the new type's element, so the first
                ' child that CreateChildren parses stays in step with the _validationType field
                ' set next.
                Element.Elements().Remove()
                Element.Add(value.Element)
                _validationType = value
            End Set
        End Property

        <IsProfileSectionReference()>
        <PropertyCategory("GeneralProperties")>
        Public Property ClassificationVariable As ClassificationVariableSection
            Get
                Return Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
            End Get
            Set(value As ClassificationVariableSection)
                Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
            End Set
        End Property

        <IsProfileSectionReference()>
        <PropertyCategory("GeneralProperties")>
        Public Property Variable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' Only the Variable property is narrowed: under a ClassificationSectionBase its
            ' candidates are that classification's referenced variables, and every other case
            ' falls through to the base list.
            If prop.PropertyInfo.Name = "Variable" Then
                Dim classificationParent = Me.FindParent(Of ClassificationSectionBase)()
                If classificationParent IsNot Nothing Then
                    Return classificationParent.ResolveReferencedVariables()
                End If
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        Public Function GetVariable() As VariableSection
            ' Order of precedence: the explicit Variable if set; otherwise, with no
            ' ClassificationVariable, the nearest parent VariableSection; otherwise
            ' ClassificationVariable.Variable. Example: Variable is Nothing and
            ' ClassificationVariable is C, so the result is C.Variable even if that is Nothing.
            Return If(Variable, If(ClassificationVariable Is Nothing, FindParent(Of VariableSection)(), ClassificationVariable.Variable))
        End Function
        Protected Overrides Function CreateElement() As XElement
            ' The default validation for a new element is a single IsNotEmpty child.
            Dim e As XElement = <var:VariableValidation Id=<%= Guid.NewGuid().ToString() %>>
                                    <var:IsNotEmpty/>
                                </var:VariableValidation>
            Return e
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Unlike the default-value section there is no Nothing check, so this needs
                ' CreateChildren to have set _validationType first.
                Return _validationType.DisplayName
            End Get
        End Property

    End Class

    Public Class ClassificationVariableValidationSection
        Inherits VariableValidationSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Protected Sub New()
        End Sub

        Protected Overrides Function CreateElement() As XElement
            ' Same layout as the base validation element, only under the
            ' ClassificationVariableValidation element name.
            Dim e As XElement = <var:ClassificationVariableValidation Id=<%= Guid.NewGuid().ToString() %>>
                                    <var:IsNotEmpty/>
                                </var:ClassificationVariableValidation>
            Return e
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' When the parent is a classification, the creating feature's ParentRef is set to the
            ' Id of that parent's VariableValidations section before the base legacy parsing runs.
            ' DirectCast throws InvalidCastException if VariableValidations is not a
            ' BuiltinProfileSection.
            If TypeOf Parent Is ClassificationSectionBase Then
                Dim validationsId = DirectCast(DirectCast(Parent, ClassificationSectionBase).VariableValidations, BuiltinProfileSection).Id
                Dim feature = CreatedByFeature
                If feature IsNot Nothing Then
                    feature.ParentRef = validationsId
                End If
            End If
            MyBase.ParseLegacyData()
        End Sub
    End Class

    Public Class TableItemVariableValidationSection
        Inherits VariableValidationSection

        Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub


        Protected Sub New()
        End Sub


        Protected Overrides Function CreateElement() As XElement
            ' Same layout as the base validation element, only under the
            ' TableItemVariableValidation element name.
            Dim e As XElement = <var:TableItemVariableValidation Id=<%= Guid.NewGuid().ToString() %>>
                                    <var:IsNotEmpty/>
                                </var:TableItemVariableValidation>
            Return e
        End Function

    End Class

End Namespace
