' Defines three profile sections on shared base classes: a validation tied to a classification, a
' built-in default variable group and a user-defined variable group. Each class reads and writes
' its settings through named properties kept by the base section, and builds a new XML element in
' CreateElement. The validation finds its target variable either directly or through its
' classification variable. It also limits the choices offered for Variable to those resolved by
' the enclosing classification. The two group classes differ in that the default one is built-in
' with a fixed Id and label, while the user one takes its label from its editable Name.
Imports System.ComponentModel
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A base class for variable validations related to classifications
    ''' </summary>
    Public Class ClassificationVariableValidationSection
        Inherits ValidationBaseSection

        ''' <summary>
        ''' This constructor is called by the profile document to deserialize a serialized profile section
        ''' </summary>
        ''' <param name="parent">The <see cref="ProfileSection"></see> that owns this section</param>
        ''' <param name="serializedSection">The serialized section to deserialize</param>
        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        ''' <summary>
        ''' These constructors are Protected, so only derived validation classes can build this
        ''' section from an XElement or with no arguments.
        ''' </summary>
        Protected Sub New(e As XElement)
            MyBase.New(e)
        End Sub
        Protected Sub New()
            MyBase.New()
        End Sub
        ''' <summary>
        ''' The <see cref="ClassificationVariableSection"/>
        ''' </summary>
        <Category("GeneralProperties")>
        <IsProfileSectionReference()>
        Public Property ClassificationVariable As ClassificationVariableSection
            Get
                ' The getter and setter must use the same key string, or the value set would not
                ' be the value read back.
                Return TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
            End Get
            Set(value As ClassificationVariableSection)
                TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' The variable to which this validation applies
        ''' </summary>
        <IsProfileSectionReference()>
        <Category("GeneralProperties")>
        Public Property Variable As VariableSection
            Get
                Return TypedProperty(Of VariableSection)("Variable").TypedValue
            End Get
            Set(value As VariableSection)
                TypedProperty(Of VariableSection)("Variable").TypedValue = value
            End Set
        End Property

        Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
            ' Only the Variable property gets its choices from the nearest
            ' ClassificationSectionBase ancestor; every other property falls back to the base
            ' list.
            If prop.PropertyInfo.Name = "Variable" Then
                Dim classificationSection = FindParent(Of ClassificationSectionBase)()
                Return classificationSection.ResolveReferencedVariables()
            End If
            Return MyBase.GetPotentialValuesFor(prop)

        End Function

        Protected Overrides Function CreateElement() As XElement
            ' Each new element gets a freshly generated GUID as its Id and starts with an
            ' IsNotEmpty child.
            Return <var:ClassificationVariableValidation Id=<%= Guid.NewGuid().ToString() %>>
                       <var:IsNotEmpty/>
                   </var:ClassificationVariableValidation>
        End Function

        Public Overrides Function GetVariable() As VariableSection
            ' A directly set Variable wins. If it is Nothing, the variable of
            ' ClassificationVariable is used, and the null-conditional gives Nothing when both are
            ' unset. For example, with Variable unset and ClassificationVariable pointing at a
            ' section whose Variable is X, the result is X.
            Return If(Variable, ClassificationVariable?.Variable)
        End Function

        Protected Overrides Sub ParseLegacyData()
            ' When the parent is a classification, the creating feature's ParentRef is set to the
            ' Id of the parent's VariableValidations. This happens before the base parsing runs.
            If TypeOf Parent Is ClassificationSectionBase Then
                Dim pid = DirectCast(Parent, ClassificationSectionBase).VariableValidations.Id
                Dim feature = CreatedByFeature
                If feature IsNot Nothing Then
                    feature.ParentRef = pid
                End If
            End If
            MyBase.ParseLegacyData()
        End Sub
    End Class

    ''' <summary>
    ''' The default variable group section
    ''' </summary>
    Public Class DefaultVariableGroupSection
        Inherits VariableGroupSection

        ''' <summary>
        ''' These constructors are Friend, so only code in this assembly can create the default
        ''' group, unlike the public constructors of UserVariableGroupSection.
        ''' </summary>
        Friend Sub New(ByVal parent As VariablesSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Friend Sub New()
            MyBase.New()
        End Sub


        Protected Overrides Function CreateElement() As XElement
            ' The Id is a fixed string rather than a GUID, so every default group element created
            ' here carries the same Id.
            Return <var:VariableDefinitionGroup Id="DefaultVariableGroup"/>
        End Function
        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return True
            End Get
        End Property

        Public Overrides Function ToString() As String
            Return "Default Variable Group"
        End Function


        Public Overrides ReadOnly Property DisplayName As String
            Get
                Return "Default Variable Group"
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A user-defined variable group section
    ''' </summary>
    Public Class UserVariableGroupSection
        Inherits VariableGroupSection

        Public Sub New(ByVal parent As VariablesSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
            MyBase.New()
        End Sub


        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' The display label follows the editable Name, so renaming the group changes how
                ' it is shown.
                Return Name
            End Get
        End Property
        ''' <summary>
        ''' The name of the variable group
        ''' </summary>
        <IsEditableProperty()>
        <Category("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        ''' <summary>
        ''' A description of the variable group
        ''' </summary>
        <Category("GeneralProperties")>
        <IsEditableProperty()>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property
        Public Overrides Function ToString() As String
            ' For example, a group named Demographics gives "Variable Group Demographics".
            Return $"Variable Group {Name}"
        End Function

    End Class
End Namespace
