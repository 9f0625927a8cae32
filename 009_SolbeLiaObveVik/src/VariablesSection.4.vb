' Defines validation sections and variable group sections backed by var-namespace XML. A variable
' validation takes its variable from its parent section. A classification variable validation
' resolves its variable from a direct reference or through a classification variable, and it
' reparents legacy creation records. The default variable group is builtin and has a fixed Id,
' while user groups carry an editable name and description. New validations start with an
' IsNotEmpty rule.
Imports System.ComponentModel
Imports SolbeLia.Library.Settings
Imports SolbeLia.Library.Common
Imports Xml = System.Xml.Linq
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class VariableValidationSection
    Inherits ValidationBaseSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()
    End Sub
    Public Overrides Function GetVariable() As VariableSection
        ' The validated variable is the parent section itself. The result is Nothing when the
        ' parent is not a VariableSection.
        Return TryCast(Parent, VariableSection)
    End Function
    Protected Overrides Function CreateElement() As Xml.XElement
        ' A new validation gets a fresh GUID Id and a single IsNotEmpty rule as its starting
        ' content.
        Dim ve = <var:VariableValidation Id=<%= Guid.NewGuid.ToString %>>
                     <var:IsNotEmpty/>
                 </var:VariableValidation>
        Return ve
    End Function
End Class
Public Class ClassificationVariableValidationSection
    Inherits ValidationBaseSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Protected Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()
    End Sub
    ''' <summary>
    ''' Reference used to reach the variable when Variable itself is not set.
    ''' </summary>
    <IsProfileSectionReference()>
    <Category("GeneralProperties")>
    Public Property ClassificationVariable As ClassificationVariableSection
        Get
            Return Me.TypedProperty(Of ClassificationVariableSection)(NameOf(ClassificationVariable)).TypedValue
        End Get
        Set(ByVal value As ClassificationVariableSection)
            Me.TypedProperty(Of ClassificationVariableSection)(NameOf(ClassificationVariable)).TypedValue = value
        End Set
    End Property
    <Category("GeneralProperties")>
    <IsProfileSectionReference()>
    Public Property Variable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue = value
        End Set
    End Property
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' Only the Variable property is limited, to the variables the enclosing classification
        ' references. Every other property uses the base candidates.
        If prop.PropertyInfo.Name = NameOf(Variable) Then
            Dim csection = Me.FindParent(Of ClassificationSectionBase)()
            Return csection.ResolveReferencedVariables()
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function
    Protected Overrides Function CreateElement() As Xml.XElement
        ' Same starting content as a plain variable validation, just under the
        ' ClassificationVariableValidation element name.
        Dim classvvalid As XElement = <var:ClassificationVariableValidation Id=<%= Guid.NewGuid.ToString() %>>
                                          <var:IsNotEmpty/>
                                      </var:ClassificationVariableValidation>
        Return classvvalid
    End Function
    ''' <summary>
    ''' A directly set Variable wins. Otherwise the classification variable's variable is used, and
    ''' Nothing is returned when neither is set.
    ''' </summary>
    Public Overrides Function GetVariable() As VariableSection
        Dim v = Me.Variable
        If v Is Nothing Then
            Dim cvs = Me.ClassificationVariable
            If cvs Is Nothing Then Return Nothing
            Return cvs.Variable
        End If
        Return v
    End Function
    Protected Overrides Sub ParseLegacyData()
        ' When the parent is a classification, the creation record (if any) is pointed at the Id
        ' of the parent's VariableValidations section, and then the base legacy pass runs.
        If TypeOf Parent Is ClassificationSectionBase Then
            Dim parentid As String = DirectCast(Parent, ClassificationSectionBase).VariableValidations.Id
            Dim createsec = Me.CreatedByFeature
            If createsec IsNot Nothing Then createsec.ParentRef = parentid
        End If
        MyBase.ParseLegacyData()
    End Sub
End Class
Public Class DefaultVariableGroupSection
    Inherits VariableGroupSection
    ''' <summary>
    ''' The constructor accepts only a VariablesSection as parent, so the default group sits
    ''' directly under the variables section.
    ''' </summary>
    Friend Sub New(parent As VariablesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Friend Sub New()
    End Sub
    Protected Overrides Function CreateElement() As XElement
        ' The Id is the fixed string "DefaultVariableGroup" rather than a GUID, so every default
        ' group element created has that same Id.
        Dim e = <var:VariableDefinitionGroup Id="DefaultVariableGroup"/>
        Return e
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
''' Group created by the user, marked non-builtin, with an editable Name and Description.
''' </summary>
Public Class UserVariableGroupSection
    Inherits VariableGroupSection
    Public Sub New(parent As VariablesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Public Sub New()

    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' The display name is the stored Name, so a group without a name shows whatever the
            ' property store holds for it.
            Return Me.Name
        End Get
    End Property
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property Name As String
        Get
            Return Me.Property(NameOf(Name)).Value
        End Get
        Set(ByVal value As String)
            ' The value is written without a change check, unlike the Header setter of variable
            ' inputs.
            Me.Property(NameOf(Name)).Value = value
        End Set
    End Property
    <IsEditableProperty()>
    <Category("GeneralProperties")>
    Public Property Description As String
        Get
            Return Me.Property(NameOf(Description)).Value
        End Get
        Set(ByVal value As String)
            Me.Property(NameOf(Description)).Value = value
        End Set
    End Property
    Public Overrides Function ToString() As String
        ' A group named "Inputs" prints as "Variable Group Inputs".
        Return $"Variable Group {Me.Name}"
    End Function
End Class
End Namespace
