' Holds one validation rule for a classification variable, stored as an XML element with a single
' child that names the kind of validation. CreateChildren parses that first child into the cached
' validation type. The Type setter replaces the child element and the cache together so the two
' stay in step, and DisplayName reads from the cache. New sections start from CreateElement with
' an IsNotEmpty rule.
Imports System.Xml.Linq

Namespace SolbeLia.ObveVik
<ParentSectionType(GetType(ClassificationSectionBase))> _
Public Class ClassificationVariableValidationSection
    Inherits Api.UserDefinedProfileSection

    Public Sub New(parent As Api.ProfileSection, serializedSection As Api.SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Protected Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Protected Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' First throws if the element has no child element, so a validation child must be present
        ' before CreateChildren runs.
        Me._validationType = VariableValidationType.Parse(Me, Element.Elements.First)
    End Sub

    <System.ComponentModel.Category("Variable"), Api.IsProfileSectionReference()> _
    Public Property ClassificationVariable() As ClassificationVariableSection
        Get
            Return Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue
        End Get
        Set(ByVal value As ClassificationVariableSection)
            Me.TypedProperty(Of ClassificationVariableSection)("ClassificationVariable").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the validation level
    ''' </summary>
    <System.ComponentModel.Category("General")> _
    Public Property Level() As ValidationLevel = ValidationLevel.Information

    ''' <summary>
    ''' Cache of the parsed validation child; it is set by CreateChildren and by the Type setter.
    ''' </summary>
    Private _validationType As VariableValidationType

    <System.ComponentModel.Category("Validation Type")> _
    Public Property Type As VariableValidationType
        Get
            Return Me._validationType
        End Get
        Set(value As VariableValidationType)
            ' Removing every existing child before adding the new one leaves exactly one
            ' validation child, the one CreateChildren later reads back with First.
            Me.Element.Elements.Remove()
            Me.Element.Add(value.Element)
            Me._validationType = value
        End Set
    End Property

    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return Me._validationType.DisplayName
        End Get
    End Property


    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new section gets its own GUID Id, and the IsNotEmpty child becomes its starting
        ' rule.
        Dim element = <var:ClassificationVariableValidation xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
                          Id=<%= Guid.NewGuid.ToString() %>>
                          <var:IsNotEmpty/>
                      </var:ClassificationVariableValidation>
        Return element
    End Function
End Class
End Namespace
