' PropertiesModeSection wraps a cw:Mode element of the profile. When built from an XElement, it
' makes sure the element has an Id and removes a fixed set of activity and file-name-definition
' reference attributes. CreateChildren builds the UserInterfaces, TableViews, Classifications and
' Activities child sections from the matching child elements and stores them in fields that the
' read-only properties return, so those properties rely on CreateChildren having run. Boolean
' settings are read and written by name through TypedProperty, and IsValidFor maps a document
' type, or the lack of one, to one of four visibility flags. Clone copies the element into a new
' UserDefinedModeSection with a fresh Id.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Xml
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Create specialized mode classes from such classes as PropertiesModeSection and UserDefinedModeSection
  ''' </summary>
  Partial Public Class PropertiesModeSection
    Inherits ModeSection

    Friend Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Gets a boolean value indicating whether the current profile has file name definitions
    ''' </summary>
    Public ReadOnly Property HasFileNameDefinitions As Boolean
      Get
        ' Only ClassificationSectionBase children found under Classifications are checked, and the
        ' loop stops at the first one with a FileNameDefinition; when there are no classifications
        ' the result is False.
        Dim hasValueActivity As Boolean = False
        For Each classificationSection In Me.Classifications.FindChildren(Of ClassificationSectionBase)()
          If classificationSection.FileNameDefinition IsNot Nothing Then
            hasValueActivity = True
            Exit For
          End If
        Next
        Return hasValueActivity
      End Get
    End Property

    ''' <summary>
    ''' Gets the UserInterfaceSection for this mode
    ''' </summary>
    Public ReadOnly Property UserInterface() As UserInterfaceSection
      Get
        ' Only the first child of UserInterfaces is used, and the result is Nothing when there are
        ' none; DirectCast throws if that first child is not a UserInterfaceSection.
        Return DirectCast(Me.UserInterfaces.Children.FirstOrDefault(), UserInterfaceSection)
      End Get
    End Property

    ''' <summary>
    ''' Gets a value indicating if this section is built in to ObveVik
    ''' </summary>
    ''' <value>False, because this type of section can be created, replaced or deleted from the Profile Explorer</value>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Gets the ClassificationsSection for this mode
    ''' </summary>
    Public ReadOnly Property Classifications() As ClassificationsSection
      Get
        Return _classifications
      End Get
    End Property

    ''' <summary>
    ''' Gets the UserInterfacesSection for this mode
    ''' </summary>
    Public ReadOnly Property UserInterfaces() As UserInterfacesSection
      Get
        Return _userInterfaces
      End Get
    End Property

    Public ReadOnly Property TableViews As TableViewsSection
      Get
        Return _tableViews
      End Get
    End Property

    ''' <summary>
    ''' Returns true if this mode contains any Tables
    ''' </summary>
    Public ReadOnly Property HasTables As Boolean
      Get
        ' FindChildren runs on the mode itself, so every ItemTableSection it finds below this mode
        ' counts, not only those under TableViews.
        Return Me.FindChildren(Of ItemTableSection).Count > 0
      End Get
    End Property

    ''' <summary>
    ''' Gets the ActivitiesSection for this mode
    ''' </summary>
    Public ReadOnly Property Activities() As ModeActivitiesSection
      Get
        Return _activites
      End Get
    End Property

    Public Overrides Sub CreateChildren()
      ' Child element names are looked up in the cw profile namespace, so elements with the same
      ' local name in another namespace are not matched.
      Dim ns = GetXmlNamespace(cw)
      Dim userInterfacesName = ns.GetName("UserInterfaces")
      Dim tableViewsName = ns.GetName("TableViews")
      Dim classificationsName = ns.GetName("Classifications")
      Dim activitiesName = ns.GetName("Activities")
      ' Each AddChild receives every element with that name, which may be an empty sequence when
      ' the mode element lacks it.
      _userInterfaces = Me.AddChild(Of UserInterfacesSection)( _
        Me.Element.Elements(userInterfacesName))
      _tableViews = Me.AddChild(Of TableViewsSection)( _
        Me.Element.Elements(tableViewsName))
      _classifications = Me.AddChild(Of ClassificationsSection)( _
         Me.Element.Elements(classificationsName))
      _activites = Me.AddChild(Of ModeActivitiesSection)( _
        Me.Element.Elements(activitiesName))
      ' The base call comes after the four fields are assigned, so they are already set while the
      ' base creates its own children.
      MyBase.CreateChildren()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
      ' Id is an unqualified attribute in the empty namespace, which matches the plain
      ' Attribute("Id") lookup below.
      Dim ns = XNamespace.Get("")
      Dim idName = ns.GetName("Id")
      Dim modeElement = Me.Element
      ' A mode element read without an Id gets a new Guid string; an existing Id is kept
      ' unchanged.
      If modeElement.Attribute("Id") Is Nothing Then
        modeElement.SetAttributeValue(idName, Guid.NewGuid().ToString())
      End If
      ' Each of these eight reference attributes is removed when present and ignored when absent,
      ' so a section built from an XElement never keeps them on its element.
      Dim att As XAttribute = modeElement.Attribute("OnSaveAsActivityRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("OnApplyActivityRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("OnCancelActivityRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("OnSelectionChangedActivityRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("OnVariableValueChangedActivityRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("PartFileNameDefinitionRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("AssemblyFileNameDefinitionRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
      att = modeElement.Attribute("DrawingFileNameDefinitionRef")
      If Not att Is Nothing Then
        att.Remove()
      End If
    End Sub

    ''' <summary>
    ''' Parameterless constructor reached through the public parameterless constructor of
    ''' UserDefinedModeSection.
    ''' </summary>
    Protected Sub New()
    End Sub

    Public Overrides Function GetClassifications() As ClassificationsSection
      Return Classifications
    End Function

    <Category("Behavior"), IsEditableProperty()> _
    Public Overrides Property ShowTableViewsByDefault As Boolean
      Get
        Return TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("ShowTableViewsByDefault").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("Behavior")> _
    Public Property ShowInputModeCommands() As Boolean
      Get
        Return TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("ShowInputModeCommands").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("Visibility")> _
    Public Property VisibleInParts() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInParts").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("VisibleInParts").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("Visibility")> _
    Public Property VisibleInAssemblies() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("Visibility")> _
    Public Property VisibleInDrawings() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue = value
      End Set
    End Property

    <IsEditableProperty(), Category("Visibility")> _
    Public Property VisibleInNoDocument() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue
      End Get
      Set(value As Boolean)
        TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' With no document type, only VisibleInNoDocument decides. For example, Assembly with
    ''' VisibleInAssemblies True returns True whatever the other flags are, and any DocumentType
    ''' other than Part, Assembly or Drawing returns False.
    ''' </summary>
    Public Overrides Function IsValidFor(documentType As System.Nullable(Of SolbeLia.Interfaces.Cad.DocumentType)) As Boolean
      If Not documentType.HasValue Then
        Return Me.VisibleInNoDocument
      End If
      Select Case documentType.Value
        Case SolbeLia.Interfaces.Cad.DocumentType.Part
          Return Me.VisibleInParts
        Case SolbeLia.Interfaces.Cad.DocumentType.Assembly
          Return Me.VisibleInAssemblies
        Case SolbeLia.Interfaces.Cad.DocumentType.Drawing
          Return Me.VisibleInDrawings
      End Select
      Return False
    End Function

    ''' <summary>
    ''' Returns the name of this section.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
      Get
        ' Falls back to the base DisplayName when Name is Nothing or an empty string.
        If String.IsNullOrEmpty(Me.Name) Then
          Return MyBase.DisplayName
        Else
          Return Me.Name
        End If
      End Get
    End Property

    Public Overrides ReadOnly Property ModeName As String
      Get
        Return "PropertiesMode"
      End Get
    End Property

    Public Overrides Function Clone() As ProfileSection
      Dim idName = XNamespace.Get("").GetName("Id")
      ' The clone starts as an empty cw:Mode element, and every child element is deep-copied into
      ' it through the XElement copy constructor.
      Dim clonedElement = <cw:Mode/>

      For Each el In Me.Element.Elements()
        clonedElement.Add(New XElement(el))
      Next

      ' The new element starts with no attributes, so every source attribute is copied.
      For Each att In Me.Element.Attributes()
        If clonedElement.Attribute(att.Name) Is Nothing Then
          clonedElement.Add(New XAttribute(att))
        End If
      Next
      ' The Id is then overwritten with a new Guid, so the clone never shares the source's Id.
      clonedElement.SetAttributeValue(idName, Guid.NewGuid().ToString())

      ' The clone is always a UserDefinedModeSection. Its XElement constructor strips the eight
      ' reference attributes again, and CreateChildren is called here because that constructor
      ' does not build the child sections.
      Dim clonedSection As New UserDefinedModeSection(clonedElement)
      clonedSection.CreateChildren()
      Return clonedSection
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

    ''' <summary>
    ''' Like the base class, this returns False, so user-defined modes can also be created, replaced
    ''' or deleted.
    ''' </summary>
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      ' A new mode element carries only a fresh Id and no child elements, so a later
      ' CreateChildren would pass empty sequences to each AddChild.
      Return <cw:Mode Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

  End Class

End Namespace
