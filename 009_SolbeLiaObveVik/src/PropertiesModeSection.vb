' Defines a properties mode built from four child groups: user interfaces, table views,
' classifications and activities. CreateChildren fills a cached field for each group, and the
' read-only accessors and helper checks all read through those fields, so CreateChildren must run
' first. Constructing from an existing element assigns a missing Id and removes a fixed set of
' older reference attributes. Per-document-type visibility flags decide whether the mode applies
' to a part, assembly, drawing or no document. Clone copies the element, gives it a new Id and
' returns it as a UserDefinedModeSection, which is also the section created for new user-defined
' modes.
Imports SolbeLia.Interfaces.Cad.DocumentType
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
    Partial Public Class PropertiesModeSection
        Inherits ModeSection

        Friend Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Public ReadOnly Property HasFileNameDefinitions As Boolean
            Get
                ' Stops at the first classification with a FileNameDefinition; with no
                ' classification sections the result is False.
                Dim fileNameSources = Me.Classifications.FindChildren(Of ClassificationSectionBase)()
                For Each fns In fileNameSources
                    If fns.FileNameDefinition IsNot Nothing Then
                        Return True
                    End If
                Next
                Return False
            End Get
        End Property

        Public ReadOnly Property UserInterface As UserInterfaceSection
            Get
                ' Only the first user interface child is used; the result is Nothing when there is
                ' none.
                Return Me.UserInterfaces.Children.FirstOrDefault
            End Get
        End Property

        Public Overrides ReadOnly Property IsBuiltinSection As Boolean
            Get
                Return False
            End Get
        End Property

        Public ReadOnly Property Classifications As ClassificationsSection
            Get
                Return _classifications
            End Get
        End Property


        Public ReadOnly Property UserInterfaces As UserInterfacesSection
            Get
                Return _userInterfaces
            End Get
        End Property


        Public ReadOnly Property TableViews As TableViewsSection
            Get
                Return _tableViews
            End Get
        End Property

        Public ReadOnly Property HasTables As Boolean
            Get
                ' Count walks every ItemTableSection found, so this gives True as soon as there is
                ' at least one.
                Return Me.FindChildren(Of ItemTableSection).Count > 0
            End Get
        End Property

        Public ReadOnly Property Activities As ModeActivitiesSection
            Get
                Return _activites
            End Get
        End Property

        Public Overrides Sub CreateChildren()
            ' Each group is created from the elements with the matching cw name, and the field is
            ' set before the base class builds the remaining children.
            _userInterfaces = Me.AddChild(Of UserInterfacesSection)(Me.Element.Elements(GetXmlNamespace(cw) + "UserInterfaces"))
            _tableViews = Me.AddChild(Of TableViewsSection)(Me.Element.Elements(GetXmlNamespace(cw) + "TableViews"))
            _classifications = Me.AddChild(Of ClassificationsSection)(Me.Element.Elements(GetXmlNamespace(cw) + "Classifications"))
            _activites = Me.AddChild(Of ModeActivitiesSection)(Me.Element.Elements(GetXmlNamespace(cw) + "Activities"))
            MyBase.CreateChildren()
        End Sub

        Friend Sub New(e As XElement)
            MyBase.New(e)
            With Me.Element
                ' An Id is assigned only when missing, so an existing Id survives loading.
                If .Attribute("Id") Is Nothing Then .@Id = Guid.NewGuid.ToString

                ' Five activity reference attributes are removed from the element during
                ' construction, so none of them survives into this section's XML.
                Dim defaultActivityAttribute = .Attribute("OnSaveAsActivityRef")
                If defaultActivityAttribute IsNot Nothing Then defaultActivityAttribute.Remove()
                defaultActivityAttribute = .Attribute("OnApplyActivityRef")
                If defaultActivityAttribute IsNot Nothing Then defaultActivityAttribute.Remove()
                defaultActivityAttribute = .Attribute("OnCancelActivityRef")
                If defaultActivityAttribute IsNot Nothing Then defaultActivityAttribute.Remove()
                defaultActivityAttribute = .Attribute("OnSelectionChangedActivityRef")
                If defaultActivityAttribute IsNot Nothing Then defaultActivityAttribute.Remove()
                defaultActivityAttribute = .Attribute("OnVariableValueChangedActivityRef")
                If defaultActivityAttribute IsNot Nothing Then defaultActivityAttribute.Remove()

                ' The three per-document-type file name definition references are likewise
                ' removed.
                Dim defaultFileNameDefinitionAttribute = .Attribute("PartFileNameDefinitionRef")
                If defaultFileNameDefinitionAttribute IsNot Nothing Then defaultFileNameDefinitionAttribute.Remove()
                defaultFileNameDefinitionAttribute = .Attribute("AssemblyFileNameDefinitionRef")
                If defaultFileNameDefinitionAttribute IsNot Nothing Then defaultFileNameDefinitionAttribute.Remove()
                defaultFileNameDefinitionAttribute = .Attribute("DrawingFileNameDefinitionRef")
                If defaultFileNameDefinitionAttribute IsNot Nothing Then defaultFileNameDefinitionAttribute.Remove()

            End With
        End Sub

        Protected Sub New()
            'Do nothing except create derived class
        End Sub


        Public Overrides Function GetClassifications() As ClassificationsSection
            Return Me.Classifications
        End Function

        <IsEditableProperty, Category("Behavior")>
        Public Overrides Property ShowTableViewsByDefault As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property ShowInputModeCommands As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue = value
            End Set
        End Property


        <IsEditableProperty, Category("Visibility")>
        Public Property VisibleInParts As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("VisibleInParts").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("VisibleInParts").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Visibility")>
        Public Property VisibleInAssemblies As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Visibility")>
        Public Property VisibleInDrawings As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Visibility")>
        Public Property VisibleInNoDocument As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' For example, a drawing returns VisibleInDrawings, no document returns
        ''' VisibleInNoDocument, and any other document type value returns False.
        ''' </summary>
        Public Overrides Function IsValidFor(documentType As Nullable(Of DocumentType)) As Boolean
            If documentType Is Nothing Then
                Return Me.VisibleInNoDocument
            End If
            Select Case documentType
                Case Part
                    Return Me.VisibleInParts
                Case Assembly
                    Return Me.VisibleInAssemblies
                Case Drawing
                    Return Me.VisibleInDrawings
            End Select
            Return False
        End Function

        Public Overrides ReadOnly Property DisplayName As String
            Get
                ' An empty or Nothing Name falls back to the base class's display name.
                If String.IsNullOrEmpty(Me.Name) Then
                    Return MyBase.DisplayName
                Else
                    Return Me.Name
                End If
            End Get
        End Property

        Public Overrides ReadOnly Property ModeName As String
            Get
                ' UserDefinedModeSection does not override this, so cloned and user-defined modes
                ' report the same mode name.
                Return "PropertiesMode"
            End Get
        End Property

        Public Overrides Function Clone() As ProfileSection
            Dim e As XElement
            ' The clone always uses the "Mode" element name, whatever the source element is
            ' called.
            e = New XElement(GetXmlNamespace(cw) + "Mode",
                             New XAttribute(XNamespace.Xmlns + "cw",
                                            GetXmlNamespace(cw).NamespaceName))

            With Me.Element
                For Each childElement As XElement In .Elements
                    ' Each child element is deep-copied, so edits to the clone do not reach the
                    ' source tree.
                    e.Add(
                        New XElement(childElement)
                    )
                Next

                For Each attribute As XAttribute In .Attributes
                    ' Attributes already on the new element, such as the xmlns:cw declaration
                    ' added above, are skipped, since adding a duplicate attribute would throw.
                    If e.Attribute(attribute.Name) Is Nothing Then e.Add(
                        New XAttribute(attribute)
                    )
                Next

                ' The copied Id is replaced with a new Guid so the clone and its source do not
                ' share an identity.
                e.@Id = Guid.NewGuid.ToString
            End With

            ' The constructor strips the legacy reference attributes from the copy and keeps the
            ' Id just set; CreateChildren then builds the child sections and cached fields before
            ' the clone is returned.
            Dim clonedMode As New UserDefinedModeSection(e)
            clonedMode.CreateChildren()
            Return clonedMode
        End Function
    End Class

    Public Class UserDefinedModeSection
        Inherits PropertiesModeSection

        Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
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


        Protected Overrides Function CreateElement() As XElement
            ' New user-defined modes use the same "Mode" element name as clones, with a fresh Guid
            ' Id.
            Return New XElement(GetXmlNamespace(cw) + "Mode",
                                New XAttribute("Id",
                                               Guid.NewGuid.ToString),
                                New XAttribute(XNamespace.Xmlns + "cw",
                                               GetXmlNamespace(cw).NamespaceName))
        End Function
    End Class
End Namespace
