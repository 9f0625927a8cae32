' Models validation rules attached to variables. Each validation element wraps a child element
' naming the rule kind, which CreateChildren parses and the Type setter replaces. A rule can point
' at a variable directly or through a classification variable. GetVariable resolves which variable
' the rule applies to, while GetPotentialValuesFor narrows the choices offered for the Variable
' reference when the rule sits inside a classification. The two subclasses differ in the element
' name they create, and the classification one also updates ParentRef during legacy parsing.
Namespace SolbeLia.ObveVik
    Public Class VariableValidationSection
        Inherits ValidationSectionBase

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New
            Mybase.new
        End Sub

        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()

            ' Only the first child element becomes the validation type; an element without
            ' children makes First throw InvalidOperationException.
            _validationType = VariableValidationType.Parse(Me, Element.Elements().First)
        End Sub


        <PropertyCategory("Validation Type")>
        Public Property Type As VariableValidationType
            Get
                Return _validationType
            End Get

            Set
                ' All existing child elements are removed before the new type's element is added.
                ' This leaves the type element as the only child, so a later CreateChildren parses
                ' this same type.
                Element.Elements.Remove()
                Element.Add(Value.Element)
                _validationType = Value
            End Set
        End Property

        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference>
        Public Property ClassificationVariable As ClassificationVariableSection
            Get
                Return TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
            End Get

            Set
                TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = Value
            End Set
        End Property

        <PropertyCategory("GeneralProperties")>
        <IsProfileSectionReference>
        Public Property Variable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get

            Set
                TypedProperty(Of VariableSection)("Variable").TypedValue = Value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
            ' The narrowing applies only to the Variable property; ClassificationVariable and
            ' every other property use the base list.
            If (prop.PropertyInfo.Name = "Variable") Then
                ' Searches ancestors for a classification; if none is found, the Variable choices
                ' also fall back to the base list.
                Dim classification = FindParent(Of ClassificationSectionBase)()

                If classification IsNot Nothing Then
                    Return classification.ResolveReferencedVariables()
                End If
            End If

            Return MyBase.GetPotentialValuesFor(prop)
        End Function

        ''' <summary>
        ''' Resolution order: an explicit Variable wins; otherwise a set ClassificationVariable
        ''' gives its own Variable, even if that is Nothing; only when both are unset does the
        ''' nearest VariableSection ancestor apply. For example, with Variable empty and
        ''' ClassificationVariable pointing at a section whose Variable is V, the result is V.
        ''' </summary>
        Public Function GetVariable() As VariableSection
            Dim outfeedEntryVariable = Variable

            If outfeedEntryVariable IsNot Nothing Then
                Return outfeedEntryVariable
            End If

            Dim classificationVariableSection = ClassificationVariable

            If classificationVariableSection Is Nothing Then
                Return FindParent(Of VariableSection)()
            Else
                Return classificationVariableSection.Variable
            End If
        End Function

        Protected Overrides Function CreateElement() As Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

            Dim name = ns.GetName("VariableValidation")
            Dim idName = XNamespace.None.GetName("Id")

            Dim varns as XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim varnsName = varns.GetName("var")
            ' New validations start with an IsNotEmpty rule as their single child.
            Dim validationTypeName = ns.GetName("IsNotEmpty")

            Dim result = New XElement(name)
            result.Add(new XAttribute(idName, Guid.NewGuid.ToString))
            result.Add(new XAttribute(varnsName, ns))

            result.Add(New XElement(validationTypeName))

            Return result
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' Reads the type parsed in CreateChildren or assigned through Type.
                Return _validationType.DisplayName
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Validation attached to a classification; it creates a ClassificationVariableValidation
    ''' element with the same IsNotEmpty starting rule.
    ''' </summary>
    Public Class ClassificationVariableValidationSection
        Inherits VariableValidationSection

        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New
            Mybase.new
        End Sub

        Protected Overrides Function CreateElement as Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

            Dim name = ns.GetName("ClassificationVariableValidation")
            Dim idName = XNamespace.None.GetName("Id")

            Dim varns as XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim varnsName = varns.GetName("var")
            Dim validationTypeName = ns.GetName("IsNotEmpty")

            Dim result = New XElement(name)
            result.Add(new XAttribute(idName, Guid.NewGuid.ToString))
            result.Add(new XAttribute(varnsName, ns))

            result.Add(New XElement(validationTypeName))

            Return result
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' Only when the direct parent is a classification is the CreatedByFeature value's
            ' ParentRef set to that classification's VariableValidations Id. In every case, the
            ' base legacy parsing runs afterwards.
            If TypeOf Parent Is ClassificationSectionBase Then
                Dim classification = DirectCast(Parent, ClassificationSectionBase)
                Dim id = classification.VariableValidations.Id

                Dim feature = CreatedByFeature

                ' A section without a CreatedByFeature value is left unchanged here.
                If feature IsNot Nothing Then
                    feature.ParentRef = id
                End If
            End If

            MyBase.ParseLegacyData()
        End Sub

    End Class

    ''' <summary>
    ''' Validation for table items; the element layout matches the base except that the element is
    ''' named TableItemVariableValidation.
    ''' </summary>
    Public Class TableItemVariableValidationSection
        Inherits VariableValidationSection

        Public Sub New(ByVal parent As ProfileSection,
                       ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Protected Sub New(e As Xml.Linq.XElement)
            MyBase.New(e)
        End Sub

        Protected Sub New
            Mybase.new
        End Sub

        Protected Overrides Function CreateElement as Xml.Linq.XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"

            Dim name = ns.GetName("TableItemVariableValidation")
            Dim idName = XNamespace.None.GetName("Id")

            Dim varns as XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim varnsName = varns.GetName("var")
            Dim validationTypeName = ns.GetName("IsNotEmpty")

            Dim result = New XElement(name)
            result.Add(new XAttribute(idName, Guid.NewGuid.ToString))
            result.Add(new XAttribute(varnsName, ns))

            result.Add(New XElement(validationTypeName))

            Return result
        End Function

    End Class
End Namespace
