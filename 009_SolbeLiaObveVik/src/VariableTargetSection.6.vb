' Represents one target of a variable: a VariableTarget element whose child element describes the
' target, plus the editable IsLegacyData and Column properties. CreateChildren turns that child
' into a VariableTargetType after the base class has built its own children. The TargetType setter
' swaps the child element and the field together. DisplayName combines the target's name, its
' position among the parent variable's targets and, for list variables, the chosen column.
Namespace SolbeLia.ObveVik
Public Class VariableTargetSection
    Inherits ProfileSectionDetailSection

    Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Public Overrides Sub CreateChildren()
        MyBase.CreateChildren()
        ' First throws if the element has no child elements, and elements built by CreateElement
        ' always start with one.
        _targetType = VariableTargetType.Parse(Me, Element.Elements().First)
    End Sub

    Public Overrides ReadOnly Property DisplayName As String
        Get
            ' The target name shows as a question mark while no target type is set.
            Dim targetName As String = "?"
            If _targetType IsNot Nothing Then
                targetName = _targetType.DisplayName
            End If
            Dim variableSection As VariableSection = TryCast(Parent, VariableSection)

            If variableSection Is Nothing Then
                Return MyBase.DisplayName
            Else
                ' Only list variables name a column; otherwise the single space just separates the
                ' words, as in Write to followed by the target name.
                Dim columnName = " "
                If TypeOf variableSection.Type Is ListVariableType Then
                    Dim dataColumn = Me.Column
                    If dataColumn Is Nothing Then
                        columnName = " Unknown column "
                    Else
                        columnName = String.Format(" Column {0} ", dataColumn.Name)
                    End If
                End If

                ' The first target of the variable is the read and write one, and this check runs
                ' before IsLegacyData, so it wins even when the target is flagged legacy. For
                ' example, the second target of a list variable with column Qty that is not legacy
                ' shows Write Column Qty to, then the target name.
                If Me Is variableSection.AllTargets.FirstOrDefault Then
                    Return String.Format("Read & Write{0}to {1}", columnName, targetName)

                ElseIf Me.IsLegacyData Then
                    Return String.Format("Read from {0}", targetName)

                Else
                    Return String.Format("Write{0}to {1}", columnName, targetName)
                End If

            End If

        End Get
    End Property

    Public ReadOnly Property Variable As VariableSection
        Get
            ' CType throws if the parent is not a VariableSection, unlike DisplayName, which
            ' checks with TryCast.
            Return CType(Parent, VariableSection)
        End Get
    End Property

    <IsEditableProperty()> _
    <System.ComponentModel.Category("Behavior")>
    Public Property IsLegacyData As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
        End Set
    End Property

    <IsProfileSectionReference> _
    <System.ComponentModel.Category("List Settings")>
    Public Property Column As DataColumnSection
        Get
            Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue
        End Get
        Set(value As DataColumnSection)
            Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
        End Set
    End Property

    Private _targetType As VariableTargetType
    ''' <summary>
    ''' Each variable source is referencing an element, property or driver.  
    ''' </summary>
    <IsEditableProperty()>
    <System.ComponentModel.Category("Variable Target")>
    Public Property TargetType As VariableTargetType
        Get
            Return _targetType
        End Get
        Set(value As VariableTargetType)
            ' Every child element is removed, not only the old target, so the section keeps
            ' exactly one child and CreateChildren parses the new target. Value must not be
            ' Nothing.
            Element.Elements.Remove()
            Element.Add(value.Element)
            _targetType = value
        End Set

    End Property

    Protected Overrides Function CreateElement() As XElement
        Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
        Dim VariableTarget = ns.GetName("VariableTarget")
        Dim xId = XNamespace.None.GetName("Id")
        Dim varNs As XNamespace = "http://www.w3.org/2000/xmlns/"
        Dim varNsName = varNs.GetName("var")
        Dim CustomProperty As XName = ns.GetName("CustomProperty")

        Dim e = New XElement(VariableTarget)
        ' Each new element gets a fresh GUID as its Id.
        e.Add(New XAttribute(xId, Guid.NewGuid().ToString()))
        e.Add(New XAttribute(varNsName, ns.NamespaceName))
        ' The empty CustomProperty child gives CreateChildren a child element to parse.
        e.Add(New XElement(CustomProperty))

        Return e
    End Function
End Class
End Namespace
