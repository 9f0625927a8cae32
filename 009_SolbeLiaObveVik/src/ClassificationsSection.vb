' Defines profile sections that are backed by XML elements in the cw and var namespaces. There is
' a builtin container for user interfaces, a user interface element bound to one variable, and two
' default-value sections that turn their first child element into a default value type. Each
' section builds new XML through CreateElement, and most of those elements get a fresh GUID Id.
' Settings are read and written through named properties kept by the base class. Legacy parsing
' adjusts the element or its creation record, then calls the base ParseLegacyData.
Imports System.ComponentModel
Imports System.Xml.Serialization
Imports SolbeLia.Library.Common
Imports SolbeLia.Library.Xml
Imports Xml = System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Builtin container whose element is cw:UserInterfaces and whose legacy children become
''' UserInterfaceSection entries.
''' </summary>
Public Class UserInterfacesSection
    Inherits BuiltinProfileSection
    Friend Sub New()
    End Sub
    Friend Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return True
        End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
        ' The element is detached from its XML parent when it has one, before its legacy children
        ' are read.
        If Me.Element.Parent IsNot Nothing Then Me.Element.Remove()
        ' Legacy cw:UserInterface children are handed to the generic legacy parser as
        ' UserInterfaceSection items under the caption "User interfaces". The base pass runs
        ' afterwards.
        Me.ParseLegacyData(Of UserInterfaceSection)(Me.Element.<cw:UserInterface>, "User interfaces", Nothing)
        MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As Xml.XElement
        Dim e As Xml.XElement = <cw:UserInterfaces/>
        Return e
    End Function
    Public Overrides Function ToString() As String
        ' The caption comes from the nearest enclosing ModeSection, so a mode displayed as "Edit"
        ' yields "Edit / User Interfaces".
        Return $"{Me.FindParent(Of ModeSection).DisplayName} / User Interfaces"
    End Function
End Class
''' <summary>
''' A user interface element bound to one VariableSection reference, with an editable header text.
''' </summary>
Public Class VariableInputSection
    Inherits UserInterfaceElementSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New()

    End Sub
    Friend Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
        Get
            Return False
        End Get
    End Property

    ''' <summary>
    ''' Stored as a typed section reference under the property name, so the value points at another
    ''' section instead of holding a copy of it.
    ''' </summary>
    <IsProfileSectionReference()>
    <Category("Behavior")>
    Public Property Variable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue
        End Get
        Set(value As VariableSection)
            Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue = value
        End Set
    End Property
    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property Header As String
        Get
            Return Me.Property(NameOf(Header)).Value
        End Get
        Set(value As String)
            ' The store is written only when the text actually differs, so assigning the same
            ' header leaves the stored property untouched.
            If value <> Me.Property(NameOf(Header)).Value Then
                Me.Property(NameOf(Header)).Value = value
            End If
        End Set
    End Property
    Protected Overrides Function CreateElement() As XElement
        ' Each new input element gets its own GUID Id.
        Dim e As XElement = <cw:Variable Id=<%= Guid.NewGuid().ToString() %>/>
        Return e
    End Function
    Protected Overrides Sub ParseLegacyData()
        ' Legacy cw:Command children become CommandSection items under the caption format
        ' "Commands for {0}", then the base legacy pass runs.
        Me.ParseLegacyData(Of CommandSection)(Me.Element.<cw:Command>, "Commands for {0}", Nothing)
        MyBase.ParseLegacyData()
    End Sub
    Public ReadOnly Property GroupBoxHeader As String
        Get
            ' Only a direct GroupBoxSection parent counts. Any other parent, or none, yields "?".
            Dim groupBox = TryCast(Parent, GroupBoxSection)
            If groupBox Is Nothing Then
                Return "?"
            Else
                Return groupBox.Header
            End If
        End Get
    End Property
    Public ReadOnly Property IsUnused As Boolean
        Get
            ' An input with no bound variable counts as unused. Otherwise the answer comes from
            ' the variable itself.
            If Variable Is Nothing Then
                Return True
            Else
                Return Variable.IsUnused
            End If

        End Get
    End Property
    ''' <summary>
    ''' Walks every classification under the enclosing PropertiesModeSection, descending through all
    ''' descendants. The nearest ClassificationSectionBase of each ClassificationVariableSection
    ''' bound to this input's variable is collected, and each one appears once. The list is empty
    ''' when there is no enclosing PropertiesModeSection.
    ''' </summary>
    Public Overloads Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
        Dim list = New List(Of ClassificationSectionBase)()
        Dim act As Action(Of ProfileSection) = Sub(s)
                                                   If TypeOf s Is ClassificationVariableSection Then
                                                       Dim cvs = TryCast(s, ClassificationVariableSection)
                                                       ' Is compares object references, so a match needs
                                                       ' the very same VariableSection instance.
                                                       If cvs.Variable Is Me.Variable Then
                                                           Dim cparent = cvs.FindParent(Of ClassificationSectionBase)()
                                                           If cparent IsNot Nothing AndAlso Not list.Contains(cparent) Then
                                                               list.Add(cparent)
                                                           End If
                                                       End If
                                                   End If
                                                   ' Recursion continues into children whether or not
                                                   ' the current section matched, so classification
                                                   ' variables at any depth are found.
                                                   For Each child In s.Children
                                                       act(child)
                                                   Next
                                               End Sub
        Dim pmodesect = Me.FindParent(Of PropertiesModeSection)()
        If pmodesect IsNot Nothing Then
            For Each classSect As ClassificationSectionBase In pmodesect.Classifications.Children
                act(classSect)
            Next
        End If
        Return list
    End Function
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Shows the bound variable's name, and falls back to the base display name while no
            ' variable is set.
            Dim v = Me.Variable
            If v Is Nothing Then
                Return MyBase.DisplayName
            Else
                Return v.DisplayName
            End If
        End Get
    End Property
End Class
''' <summary>
''' Default value inside a classification. The target variable is either referenced directly or
''' reached through a classification variable.
''' </summary>
Public Class ClassificationDefaultValueSection
    Inherits DefaultValueBaseSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Protected Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()
    End Sub
    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' After the base creates the children, the first child element is parsed into the default
        ' value type. Enumerable.First throws when the element has no child elements at all.
        Me._defaultValueType = DefaultValueType.Parse(Me, Element.Elements().First)
    End Sub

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
    <IsProfileSectionReference()>
    <Category("GeneralProperties")>
    Public Property Variable As VariableSection
        Get
            Return Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue
        End Get
        Set(ByVal value As VariableSection)
            Me.TypedProperty(Of VariableSection)(NameOf(Variable)).TypedValue = value
        End Set
    End Property
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        ' Only the Variable property gets a restricted pick list, namely the variables the
        ' enclosing classification references. Every other property uses the base candidates.
        If prop.PropertyInfo.Name = NameOf(Variable) Then
            Dim csection = Me.FindParent(Of ClassificationSectionBase)()
            Return csection.ResolveReferencedVariables()
        End If
        Return MyBase.GetPotentialValuesFor(prop)
    End Function
    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' Shows "Undefined" until CreateChildren has parsed a default value type.
            If Me._defaultValueType Is Nothing Then
                Return "Undefined"
            Else
                Return Me._defaultValueType.DisplayName
            End If
        End Get
    End Property
    Protected Overrides Function CreateElement() As Xml.XElement
        ' A new section starts with an empty text default value, so CreateChildren always finds a
        ' first child element to parse.
        Dim variablesElement = <var:ClassificationDefaultValue Id=<%= Guid.NewGuid.ToString() %>>
                                   <var:TextDefaultValue Value=""/>
                               </var:ClassificationDefaultValue>

        Return variablesElement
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
        ' of the parent's ClassificationDefaultValues section before the base legacy pass runs.
        If TypeOf Parent Is ClassificationSectionBase Then
            Dim parentid As String = DirectCast(Parent, ClassificationSectionBase).ClassificationDefaultValues.Id
            Dim createsec = Me.CreatedByFeature
            If createsec IsNot Nothing Then createsec.ParentRef = parentid
        End If
        MyBase.ParseLegacyData()
    End Sub
End Class
''' <summary>
''' Default value owned by a variable, parsed in the same way as the classification default value.
''' </summary>
Public Class VariableDefaultValueSection
    Inherits DefaultValueBaseSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub
    Public Sub New(e As Xml.XElement)
        MyBase.New(e)
    End Sub
    Protected Sub New()
    End Sub
    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        Me._defaultValueType = DefaultValueType.Parse(Me, Element.Elements().First)
    End Sub
    Public Overrides ReadOnly Property DisplayName As String
        Get
            If Me._defaultValueType Is Nothing Then
                Return "Undefined"
            Else
                Return Me._defaultValueType.DisplayName
            End If
        End Get
    End Property

    Protected Overrides Function CreateElement() As Xml.XElement
        Dim e = <var:VariableDefaultValue Id=<%= Guid.NewGuid.ToString() %>>
                    <var:TextDefaultValue Value=""/>
                </var:VariableDefaultValue>
        Return e
    End Function
    Public Overrides Function GetVariable() As VariableSection
        ' The variable is the parent section itself. The result is Nothing when the parent is not
        ' a VariableSection.
        Return TryCast(Me.Parent, VariableSection)
    End Function
End Class

End Namespace
