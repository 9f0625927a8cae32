' Represents one target of a variable, kept as a child section of a VariableSection, whose XML
' holds exactly one child element describing the target type. CreateChildren parses that child
' into the cached target type, and the TargetType setter swaps the child element and the cache
' together. DisplayName combines the parent variable's type, the list column, the target's
' position among the parent's targets and the legacy flag into a readable label. New elements
' always get a fresh Id and a CustomProperty child, so CreateChildren has a child to parse.
Imports System.Xml.Linq
Imports System.ComponentModel

Namespace SolbeLia.ObveVik
        Public Class VariableTargetSection
        Inherits ProfileSectionDetailSection


        Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub
        Friend Sub New(e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()
        End Sub
        Public Overrides Sub CreateChildren()
            MyBase.CreateChildren()
            ' First throws when the element has no child elements. Elements built by CreateElement
            ' always contain one, and the TargetType setter keeps exactly one.
            _targetType = VariableTargetType.Parse(Me, Element.Elements().First)
        End Sub

        Private _targetType As VariableTargetType

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' A question mark stands in until CreateChildren has parsed a target type.
                Dim targetName = "?"
                If _targetType IsNot Nothing Then
                    targetName = _targetType.DisplayName
                End If

                ' When the parent is not a VariableSection, the base display name is returned
                ' before any target-list logic runs.
                Dim v = TryCast(Parent, VariableSection)
                If v Is Nothing Then
                    ' Probably in purge....
                    Return MyBase.DisplayName
                End If
                Dim columnPrefix = " "
                ' Column text is added only for list variables. For example, a list variable with
                ' column Price as its first target gives "Read & Write Column Price to X", while a
                ' non-list first target gives "Read & Write to X".
                If v.Type IsNot Nothing AndAlso TypeOf v.Type Is ListVariableType Then
                    Dim col = Column
                    If col Is Nothing Then
                        columnPrefix = " Unknown column "
                    Else
                        columnPrefix = $" Column {col.Name} "
                    End If

                End If

                ' Only the first entry in the parent's AllTargets gets Read & Write. Later targets
                ' read "Read from" when IsLegacyData is set and "Write to" otherwise.
                If Me Is v.AllTargets.FirstOrDefault() Then
                    Return $"Read & Write{columnPrefix}to {targetName}"
                Else
                    If IsLegacyData Then
                        Return $"Read from{columnPrefix}{targetName}"
                    Else
                        Return $"Write{columnPrefix}to {targetName}"
                    End If
                End If
            End Get
        End Property

        Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
            If groupName = "VariableTarget" Then
                ' The help page name is the runtime class name of the target type in lower case,
                ' so a class named Foo maps to foo.htm. A Nothing TargetType throws here.
                Dim help = $"{TargetType.GetType.Name.ToLowerInvariant}.htm"
                Dim tab = "Settings"
                Return New Tuple(Of String, String)(help, tab)
            Else
                Return MyBase.GetHelpTopic(groupName)
            End If
        End Function


        Public ReadOnly Property Variable As VariableSection
            Get

                ' Parent is converted to VariableSection on return, so this relies on the parent
                ' being a variable section.
                Return Parent

            End Get
        End Property

        <Category("Behavior")>
        <IsEditableProperty()>
        Public Property IsLegacyData As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue
            End Get
            Set
                Me.TypedProperty(Of Boolean)("IsLegacyData").TypedValue = value
            End Set
        End Property


        <Category("ListSettings")>
        <IsProfileSectionReference>
        Public Property Column As DataColumnSection
            Get
                Return Me.TypedProperty(Of DataColumnSection)("Column").TypedValue

            End Get
            Set
                Me.TypedProperty(Of DataColumnSection)("Column").TypedValue = value
            End Set
        End Property

        <Category("VariableTarget")>
        <IsEditableProperty()>
        Public Property TargetType As VariableTargetType
            Get
                Return _targetType
            End Get
            Set(value As VariableTargetType)
                ' All existing children are removed before the new element is added, which keeps
                ' the single child that CreateChildren reads with First. The cache is updated last
                ' to match.
                Element.Elements.Remove()
                Element.Add(value.Element)
                _targetType = value
            End Set
        End Property


        Protected Overrides Function CreateElement() As XElement
            Dim ns As XNamespace = "http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd"
            Dim emptyns As XNamespace = ""
            Dim variablens As XNamespace = "http://www.w3.org/2000/xmlns/"

            Dim VariableTargetName = ns.GetName("VariableTarget")
            Dim VariableIdName = emptyns.GetName("Id")
            Dim VariableTargetPrefix As XName = variablens.GetName("var")
            Dim VariableTargetTypeName = ns.GetName("CustomProperty")


            ' Each call makes a new Guid Id, so every newly created target element gets its own
            ' identifier.
            Dim e = <var:VariableTarget Id=<%= Guid.NewGuid.ToString %>
                        xmlns:var="http://www.solbelia.com/Schemas/VariableDefinition.1.0.0.xsd">
                        <var:CustomProperty/>
                    </var:VariableTarget>

            Return e

        End Function

    End Class
End Namespace
