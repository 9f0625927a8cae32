' VariableSection models one variable definition held as XML in a profile tree, nested under a
' VariableGroupSection. Name, description, read-only flag and data type live in named properties,
' while the variable type sits under a VariableType element and the targets, default value and
' validations are child sections. Other sections elsewhere under the root refer to a variable by
' object identity, so several queries scan the root and compare with Is Me. Old XML layouts are
' rewritten during legacy parsing into VariableTarget and VariableDefaultValue wrappers with new
' Guid ids. The resolve methods follow ReferencedVariable targets recursively until they reach
' concrete target types.
Imports System.ComponentModel
Imports System.Globalization
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">

Namespace SolbeLia.ObveVik
<ParentSectionType(GetType(VariableGroupSection))>
Partial Public Class VariableSection
    Inherits UserDefinedProfileSection
    Implements IVariableDefinition

#Region "Constructors"
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub
#End Region ' Constructors

#Region "Properties"
    ''' <summary>
    ''' Follows Name, so renaming the variable also changes the label shown for it.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
        Get
            Return Name
        End Get
    End Property

    ''' <summary>
    ''' Flattens the variables of every ClassificationVariableSectionBase under Root and compares
    ''' them by reference. It returns False at the first match and True when nothing matches,
    ''' including when there are no classifications at all.
    ''' </summary>
    Public ReadOnly Property IsUnused As Boolean
        Get
            For Each v In Root.FindChildren(Of ClassificationVariableSectionBase).SelectMany(Function(c) c.GetVariables)
                If v Is Me Then Return False
            Next
            Return True
        End Get
    End Property
#End Region ' Properties

#Region "Property Identifiers"
    <Category("General Properties"), IsEditableProperty>
    Public Property Name As String
        Get
            Return [Property]("Name").Value
        End Get
        Set
            ' The write happens only when the value changes. VB string comparison treats Nothing
            ' and "" as equal, so setting "" over a Nothing name writes nothing.
            If value <> [Property]("Name").Value Then [Property]("Name").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gives a name usable in equations, for example "Part No. 1/A" becomes "PartNo1A". Other
    ''' characters such as underscores or parentheses are kept, and two names that differ only in
    ''' the stripped characters give the same result.
    ''' </summary>
    Public ReadOnly Property EquationVariableName As String
        Get
            Dim varName = Name
            ' Remove ' ', '-', '.', ',', '*', '/' and '\' from variable name
            For Each c In " -.,*/\".ToCharArray
                varName = varName.Replace(c, "")
            Next
            Return varName
        End Get
    End Property

    <Category("General Properties"), IsEditableProperty(IsMultiline:=True)>
    Public Property Description As String
        Get
            Return [Property]("Description").Value
        End Get
        Set
            [Property]("Description").Value = value
        End Set
    End Property

    <Category("General Properties"), IsEditableProperty>
    Public Property IsReadOnly As Boolean
        Get
            Return TypedProperty(Of Boolean)("IsReadOnly").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("IsReadOnly").TypedValue = value
        End Set
    End Property

    <Category("Behavior"), IsEditableProperty>
    Public Property DataType As VariableDataType
        Get
            Return TypedProperty(Of VariableDataType)("DataType").TypedValue
        End Get
        Set(value As VariableDataType)
            TypedProperty(Of VariableDataType)("DataType").TypedValue = value
        End Set
    End Property

    Public Property PrimaryCustomPropertyName As String
        Get
            ' A direct custom-property target returns its PropertyName. A referenced-variable
            ' target asks that variable in turn, so chains of references resolve to the end of the
            ' chain. Any other case gives an empty string.
            Dim pt = PrimaryTarget
            If pt IsNot Nothing AndAlso TypeOf pt.TargetType Is CustomPropertyVariableTargetType Then
                Return DirectCast(pt.TargetType, CustomPropertyVariableTargetType).PropertyName
            ElseIf pt IsNot Nothing AndAlso TypeOf pt.TargetType Is ReferencedVariableVariableTargetType Then
                Dim referencedVariableTarget = DirectCast(pt.TargetType, ReferencedVariableVariableTargetType)
                If referencedVariableTarget.Variable IsNot Nothing Then
                    Return referencedVariableTarget.Variable.PrimaryCustomPropertyName
                Else
                    Return String.Empty
                End If
            Else
                Return String.Empty
            End If
        End Get
        Set(value As String)
            ' Only a direct custom-property primary target is updated. For a referenced or missing
            ' target the value is silently dropped, so reading the property straight afterwards
            ' may not return what was set.
            Dim pt = PrimaryTarget
            If pt IsNot Nothing AndAlso TypeOf pt.TargetType Is CustomPropertyVariableTargetType Then
                DirectCast(pt.TargetType, CustomPropertyVariableTargetType).PropertyName = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' These explicit, private implementations let IVariableDefinition callers read Name and
    ''' Description while the class keeps its own writable properties.
    ''' </summary>
    Private ReadOnly Property IVariableDefinition_Description As String Implements IVariableDefinition.Description
        Get
            Return Description
        End Get
    End Property

    Private ReadOnly Property IVariableDefinition_Name As String Implements IVariableDefinition.Name
        Get
            Return Name
        End Get
    End Property
#End Region ' Property Identifiers

#Region "Classifications"
    ''' <summary>
    ''' With no RootSection, as for a detached section, the result is empty. The query is lazy and
    ''' runs when enumerated. Every matching ClassificationVariableSection must have a
    ''' ClassificationSectionBase parent or the cast throws, and Distinct lists a classification
    ''' once even if it uses this variable twice.
    ''' </summary>
    Public Function ResolveUsedInClassifications() As IEnumerable(Of ClassificationSectionBase)
        If RootSection Is Nothing Then Return {}

        Return (From cvs In RootSection.FindChildren(Of ClassificationVariableSection)()
                Where cvs.Variable Is Me
                Select DirectCast(cvs.Parent, ClassificationSectionBase)).Distinct
    End Function
#End Region ' Classifications

#Region "Public Methods"
    '  This method will return a closure method that
    '  will return the variable value in the correct type
    Public Function CreateAccessor() As Func(Of ISelection, Object)
        ' The converter is picked once, when the accessor is built, so a later change to DataType
        ' does not affect accessors already handed out.
        Dim convert As Func(Of String, Object)
        Select Case DataType
            Case VariableDataType.Integer
                convert = Function(value As String) As Object
                              ' A missing value gives a boxed Integer 0. A failed parse also
                              ' leaves 0: "12" gives 12, but "1.5" and "abc" give 0 because
                              ' NumberStyles.Integer allows no decimal point.
                              If value Is Nothing Then Return 0
                              Dim result As Integer
                              Integer.TryParse(value, NumberStyles.Integer, CultureInfo.InvariantCulture, result)
                              Return result
                          End Function
            Case VariableDataType.Float
                convert = Function(value As String) As Object
                              ' Parsing uses the invariant culture, so "1.5" gives 1.5, while
                              ' "1,5" fails (Float has no thousands separator) and gives 0.0.
                              If value Is Nothing Then Return 0.0
                              Dim result As Double
                              Double.TryParse(value, NumberStyles.Float, CultureInfo.InvariantCulture, result)
                              Return result
                          End Function
            Case Else
                ' Other data types pass the raw string through, so a missing value comes back as
                ' Nothing.
                convert = Function(value As String) value
        End Select

        ' Id is read at each call. A selection without this variable goes down the same path as a
        ' Nothing value and gets the type's default.
        Return Function(vs As ISelection)
                   If vs.HasVariable(Id) Then
                       Dim value = vs.VariableValue(Id)
                       Return convert(value)
                   Else
                       Return convert(Nothing)
                   End If
               End Function
    End Function

    ''' <summary>
    ''' Adds references for each validation, for the variable type and for each target's type to the
    ''' base list. Type must already be set, as CreateChildren does, or the Type.GetReferences call
    ''' fails.
    ''' </summary>
    Public Overrides Function GetReferences() As List(Of ProfileSectionReference)
        Dim refs = MyBase.GetReferences
        For Each vv In Validations
            refs.AddRange(ProfileSectionReference.Create(Me, vv))
        Next

        refs.AddRange(Type.GetReferences)

        For Each vt In AllTargets
            refs.AddRange(ProfileSectionReference.Create(Me, vt.TargetType))
        Next

        Return refs
    End Function

#End Region ' Public Methods

#Region "Override Methods"
    ''' <summary>
    ''' A new definition gets a fresh Guid id, a Text variable type and an empty DefaultValue. The
    ''' legacy default-value conversion below removes an empty DefaultValue like this one, because
    ''' it has no child to wrap.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Return <var:VariableDefinition Id=<%= Guid.NewGuid.ToString %>>
                   <var:VariableType>
                       <var:Text/>
                   </var:VariableType>
                   <var:DefaultValue/>
               </var:VariableDefinition>
    End Function

    Public Overrides Function ToString() As String
        Return $"Variable {Name}"
    End Function
#End Region ' Override Methods

#Region "Legacy Data"
    Protected Overrides Sub ParseLegacyData()
        MyBase.ParseLegacyData()

        ' An old target element holds a single section element. That child is detached and wrapped
        ' in a VariableTarget with a new Guid, and ColumnRef is copied across; the attribute is
        ' left out when the old element has none. Elements with other names yield Nothing.
        Dim vtd = Function(e As XElement) As VariableTargetSection
                      Select Case e.Name.LocalName
                          Case "PrimaryTarget", "SecondaryTarget", "LegacyData", "VariableTarget"
                              ' Get the old single child section element
                              Dim oldValue = e.Elements.First
                              ' strip the element out of its current home
                              oldValue.Remove()
                              ' Create our new top level section with a guid and the column reference
                              Dim xml = <var:VariableTarget Id=<%= Guid.NewGuid.ToString %> ColumnRef=<%= e.@ColumnRef %>><%= oldValue %></var:VariableTarget>
                              ' ReplaceWith keeps the new wrapper at the old element's position
                              ' among its siblings.
                              e.ReplaceWith(xml)
                              Return New VariableTargetSection(xml)
                      End Select
                      Return Nothing
                  End Function
        ParseLegacyData(Of VariableTargetSection)(Element.Elements, Nothing, vtd)

        ' Wraps the first child of an old DefaultValue in a VariableDefaultValue with a new id. A
        ' DefaultValue with no child is simply removed and yields Nothing.
        Dim varDefaultValue = Function(e As XElement) As VariableDefaultValueSection
                                  Select Case e.Name.LocalName
                                      ' Ok, need a var default value
                                      Case "DefaultValue"
                                          Dim child = e.Elements.FirstOrDefault
                                          If child Is Nothing Then
                                              e.Remove()
                                          Else
                                              Dim xml = <var:VariableDefaultValue Id=<%= Guid.NewGuid.ToString %>><%= child %></var:VariableDefaultValue>
                                              e.ReplaceWith(xml)
                                              Return New VariableDefaultValueSection(xml)
                                          End If
                                  End Select
                                  Return Nothing
                              End Function
        ParseLegacyData(Of VariableDefaultValueSection)(Element.Elements, Nothing, varDefaultValue)
    End Sub
#End Region ' Legacy Data

#Region "Variable Type"
    ''' <summary>
    ''' The type comes from the first child of VariableType. If the element is missing or empty, a
    ''' Text type is assigned through the Type setter, which also writes its XML. A parsed type
    ''' already sits in the XML, so only the field is set. Type is ready before the base creates the
    ''' other children.
    ''' </summary>
    Public Overrides Sub CreateChildren()
        Dim tElement = Element.<var:VariableType>.FirstOrDefault
        If tElement Is Nothing OrElse tElement.Elements.Count = 0 Then
            Type = New TextVariableType(Me)
        Else
            _variableType = VariableType.Parse(tElement.Elements.First, Me)
        End If
        MyBase.CreateChildren()
    End Sub

    Public Property Type As VariableType
        Get
            Return _variableType
        End Get
        Set(value As VariableType)
            ' The comparison is by reference, so assigning the same instance again leaves the XML
            ' untouched.
            If Not _variableType Is value Then
                Dim typeElement = Element.<var:VariableType>.FirstOrDefault
                If typeElement Is Nothing Then
                    typeElement = New XElement(GetXmlNamespace(var) + "VariableType")
                    Element.Add(typeElement)
                End If
                ' Replaces the old type's XML with the new one. Setting Nothing leaves an empty
                ' VariableType, which CreateChildren reads as Text.
                typeElement.Elements.Remove()
                If value IsNot Nothing Then typeElement.Add(value.Element)
                _variableType = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Lazy reference-identity query, and empty when the section has no RootSection.
    ''' </summary>
    Public ReadOnly Property VariableInputSections As IEnumerable(Of VariableInputSection)
        Get
            If RootSection Is Nothing Then
                Return {}
            Else
                Return From v In RootSection.FindChildren(Of VariableInputSection)
                       Where v.Variable Is Me
                       Select v
            End If
        End Get
    End Property

#End Region ' Variable Type

#Region " Variable Defaults "

    ''' <summary>
    ''' Gives the first VariableDefaultValueSection child, or Nothing if there is none.
    ''' </summary>
    Public ReadOnly Property DefaultValue As VariableDefaultValueSection
        Get
            Return (From child In Children
                    Where TypeOf child Is VariableDefaultValueSection
                    Select DirectCast(child, VariableDefaultValueSection)).FirstOrDefault
        End Get
    End Property

#End Region ' Variable Defaults

#Region " Classification Variables "

    ''' <summary>
    ''' Works the same way as VariableInputSections, but for ClassificationVariableSection.
    ''' </summary>
    Public ReadOnly Property ClassificationVariables As IEnumerable(Of ClassificationVariableSection)
        Get
            If RootSection Is Nothing Then Return {}
            Return From v In RootSection.FindChildren(Of ClassificationVariableSection)
                   Where v.Variable Is Me
                   Select v
        End Get
    End Property
#End Region ' Classification Variables

#Region " Resolve Value Sources "
    Public ReadOnly Property Validations As IEnumerable(Of VariableValidationSection)
        Get
            Return FindChildren(Of VariableValidationSection)()
        End Get
    End Property

#End Region ' Resolve Value Sources

#Region "Resolve Value Targets"

    ''' <summary>
    ''' Gives the first VariableTargetSection child in child order, whether or not it is legacy
    ''' data.
    ''' </summary>
    Public ReadOnly Property PrimaryTarget As VariableTargetSection
        Get
            Return ( _
                From child In Children
                Where TypeOf child Is VariableTargetSection
                Select DirectCast(child, VariableTargetSection)).FirstOrDefault
        End Get
    End Property

    Public ReadOnly Property SecondaryTargets As IEnumerable(Of VariableTargetSection)
        Get
            ' And does not short-circuit, so PrimaryTarget is queried again for each child. The
            ' AndAlso still prevents the cast from running on children that are not targets.
            ' Legacy targets are excluded.
            Return _
                From vt In Children
                Where TypeOf vt Is VariableTargetSection And vt IsNot PrimaryTarget AndAlso Not DirectCast(vt, VariableTargetSection).IsLegacyData
                Select DirectCast(vt, VariableTargetSection)
        End Get
    End Property

    Public ReadOnly Property LegacyDatas As IEnumerable(Of VariableTargetSection)
        Get
            ' Can include the primary target when that target is marked as legacy.
            Return _
                From child In Children
                Where TypeOf child Is VariableTargetSection AndAlso DirectCast(child, VariableTargetSection).IsLegacyData
                Select DirectCast(child, VariableTargetSection)
        End Get
    End Property

    Public ReadOnly Property AllTargets As IEnumerable(Of VariableTargetSection)
        Get
            Return From vt In Children
                   Where TypeOf vt Is VariableTargetSection
                   Select DirectCast(vt, VariableTargetSection)
        End Get
    End Property
#End Region ' Resolve Value Targets

#Region "Resolve Value Sources"
    <System.Diagnostics.DebuggerStepThrough()>
    Public Iterator Function ResolveValueSources() As IEnumerable(Of VariableTargetType)
        ' A target counts when it is the first child of any kind, or when it is legacy data. If
        ' the first child is, say, a default value, only legacy targets qualify. Children.First
        ' cannot be empty here because the loop only runs when a target child exists. A reference
        ' whose variable cannot be resolved yields nothing.
        For Each vt In AllTargets
            If (vt Is Children.First) Or (vt.IsLegacyData) Then
                If TypeOf vt.TargetType Is ReferencedVariableVariableTargetType Then
                    Dim referencedVariableTarget = DirectCast(vt.TargetType, ReferencedVariableVariableTargetType)
                    Dim sourceVariable = referencedVariableTarget.Variable
                    If sourceVariable IsNot Nothing Then
                        For Each target In sourceVariable.ResolveValueSources
                            Yield target
                        Next
                    End If
                Else
                    Yield vt.TargetType
                End If
            End If
        Next
    End Function

    ''' <summary>
    ''' For example, if variable A's target refers to B, and B's primary target is a custom
    ''' property, the result is that custom-property type.
    ''' </summary>
    Public Function ResolveValueTarget(variableTargetType As VariableTargetType) As VariableTargetType
        If TypeOf variableTargetType Is ReferencedVariableVariableTargetType Then
            Dim referencedVariableTarget = DirectCast(variableTargetType, ReferencedVariableVariableTargetType)
            Dim sourceVariable = referencedVariableTarget.Variable
            ' Follows the chain of referenced variables through each one's PrimaryTarget until it
            ' reaches a non-referenced target type. A missing variable or target gives Nothing.
            If sourceVariable Is Nothing OrElse sourceVariable.PrimaryTarget Is Nothing Then Return Nothing
            Return ResolveValueTarget(sourceVariable.PrimaryTarget.TargetType)
        Else
            Return variableTargetType
        End If
    End Function

#End Region ' Resolve Value Sources

#Region "Resolve Value Targets"
    <System.Diagnostics.DebuggerStepThrough()>
    Public Iterator Function ResolveValueTargets() As IEnumerable(Of VariableTargetType)
        For Each vt In AllTargets
            ' Takes the first child, plus any non-legacy target without a Column. A referenced
            ' variable is expanded through its ResolveValueSources, so its first-child and legacy
            ' targets are what get yielded.
            If (vt Is Children.First) Or (Not vt.IsLegacyData And vt.Column Is Nothing) Then
                If TypeOf vt.TargetType Is ReferencedVariableVariableTargetType Then
                    Dim referencedVariableTarget = DirectCast(vt.TargetType, ReferencedVariableVariableTargetType)
                    Dim referencedVariable = referencedVariableTarget.Variable
                    If referencedVariable IsNot Nothing Then
                        For Each target In referencedVariable.ResolveValueSources
                            Yield target
                        Next
                    End If
                Else
                    Yield vt.TargetType
                End If
            End If
        Next
    End Function
#End Region ' Resolve Value Targets

#Region "Resolve Legacy Datas"
    <System.Diagnostics.DebuggerStepThrough()>
    Public Iterator Function ResolveLegacyDatas() As IEnumerable(Of VariableTargetType)
        For Each vt In AllTargets
            ' Takes the legacy targets that are not the first child; a legacy first child is
            ' returned by ResolveValueSources instead. Together the two methods split the legacy
            ' targets by position, and references are expanded the same way.
            If (vt IsNot Children.First) And (vt.IsLegacyData) Then
                If TypeOf vt.TargetType Is ReferencedVariableVariableTargetType Then
                    Dim referencedVariableTarget = DirectCast(vt.TargetType, ReferencedVariableVariableTargetType)
                    Dim referencedVariable = referencedVariableTarget.Variable
                    If referencedVariable IsNot Nothing Then
                        For Each target In referencedVariable.ResolveValueSources
                            Yield target
                        Next
                    End If
                Else
                    Yield vt.TargetType
                End If
            End If
        Next
    End Function
#End Region ' Resolve Legacy Datas

End Class
End Namespace
