' NumberFormatSection is a user-defined profile section that holds a name, a digit count, a prefix
' and a suffix, and copies the last three into a NumberGenerator.NumberFormat when asked.
' RootSection wraps the profile's top element: it reads and writes header text and an optional
' legacy script, and exposes the child sections stored in its fields. It also orders legacy
' parsing so file and directory names are parsed before every other child. CreateChildren places
' Lists right after the Header and Features right after Lists. CreateProfileExpressionService
' builds an expression service from the current variables, a "-" separator and reference
' converters that look up sections in this tree.
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">
Imports <xmlns:sh="http://www.solbelia.com/Schemas/Scripting/ScriptHost.1.1.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class NumberFormatSection
    Inherits UserDefinedProfileSection

#Region "Constructors"

    Protected Sub New(parent As NumberGeneratorSectionBase, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New()
      MyBase.New()
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Builds a new format object from the section's current values each time it is called, so
    ''' later edits to the section are not seen by objects already returned.
    ''' </summary>
    Public Function CreateFormatObject() As SolbeLia.NumberGenerator.NumberFormat
      Dim result = New SolbeLia.NumberGenerator.NumberFormat()
      result.NumberOfDigits = Me.Digits
      result.Prefix = Me.Prefix
      result.Suffix = Me.Suffix
      Return result
    End Function
#End Region

#Region "Protected Overrides"

    Protected Overrides Function CreateElement() As XElement
      ' Guid.NewGuid gives each newly created element its own Id, and Increment starts at "1".
      Dim result = <cw:NumberFormat Id=<%= Guid.NewGuid().ToString() %> Increment="1"/>
      Return result
    End Function

#End Region

#Region "Public Overrides"

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        ' False marks this section as user-defined, unlike RootSection, which returns True.
        Return False
      End Get
    End Property

#End Region

#Region "Public Properties"
    <System.ComponentModel.Category("GeneralProperties")>
    <IsEditableProperty>
    Public Property Name() As String
      Get
        Return Me.Property(NameOf(Name)).Value
      End Get
      Set(ByVal value As String)
        Me.Property(NameOf(Name)).Value = value
      End Set
    End Property

    <System.ComponentModel.Category("ValueFormat")>
    <IsEditableProperty>
    Public Property Digits() As Integer
      Get
        ' Digits is the only property here read and written through the Integer-typed accessor;
        ' the others use the plain string Property.
        Return Me.TypedProperty(Of Integer)(NameOf(Digits)).TypedValue
      End Get
      Set(ByVal value As Integer)
        Me.TypedProperty(Of Integer)(NameOf(Digits)).TypedValue = value
      End Set
    End Property

    <System.ComponentModel.Category("ValueFormat")>
    <IsEditableProperty>
    Public Property Prefix() As String
      Get
        Return Me.Property(NameOf(Prefix)).Value
      End Get
      Set(ByVal value As String)
        Me.Property(NameOf(Prefix)).Value = value
      End Set
    End Property

    <System.ComponentModel.Category("ValueFormat")>
    <IsEditableProperty>
    Public Property Suffix() As String
      Get
        Return Me.Property(NameOf(Suffix)).Value
      End Get
      Set(ByVal value As String)
        Me.Property(NameOf(Suffix)).Value = value
      End Set
    End Property
#End Region


  End Class




  Partial Public Class RootSection
    Inherits AttachedXmlElementSection

#Region "Constructors"

    ''' <summary>
    ''' Only this constructor sets _profile; a RootSection built from a bare XElement keeps _profile
    ''' as Nothing, so its Profile property returns Nothing.
    ''' </summary>
    Friend Sub New(profile As Profile)
      MyBase.New(profile.DocumentElement)
      _profile = profile
    End Sub

    Friend Sub New(e As XElement)
      ' CreateElements runs at construction only on this path; the Profile-based constructor
      ' leaves it to CreateChildren.
      MyBase.New(e)
      Me.CreateElements()
    End Sub

#End Region

#Region "Public Overrides"

    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        Return True
      End Get
    End Property
#End Region

#Region "Public Properties"
    Public ReadOnly Property Profile() As Profile
      Get
        Return Me._profile
      End Get
    End Property

    Public Property ProfileDescription() As String
      Get
        ' First() throws InvalidOperationException when Header or ProfileDescription is absent,
        ' and the setter writes only into existing elements and never creates them.
        Return Me.Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value
      End Get
      Set(ByVal value As String)
        Me.Element.<cw:Header>.First().<cw:ProfileDescription>.First().Value = value
      End Set
    End Property

    Public Property ProfileComments() As String
      Get
        Return Me.Element.<cw:Header>.First().<cw:Comments>.First().Value
      End Get
      Set(ByVal value As String)
        Me.Element.<cw:Header>.First().<cw:Comments>.First().Value = value
      End Set
    End Property

    Public Property LegacyScript() As String
      Get
        ' The getter returns Nothing when there is no Script element, no Code element, or the code
        ' text is empty, so callers only see Nothing or non-empty text.
        Dim scriptel = Me.Element.<sh:Script>.FirstOrDefault()
        If scriptel Is Nothing Then Return Nothing

        Dim codeel = scriptel.<sh:Code>.FirstOrDefault()
        If codeel Is Nothing Then Return Nothing

        If String.IsNullOrEmpty(codeel.Value) Then Return Nothing
        Return codeel.Value
      End Get
      Set(ByVal value As String)
        Dim scriptel = Me.Element.<sh:Script>.FirstOrDefault()
        ' When no Script or Code element exists, the setter does nothing, so it can change or
        ' clear a script but cannot add one.
        If scriptel Is Nothing Then Exit Property

        Dim codeel = scriptel.<sh:Code>.FirstOrDefault()
        If codeel Is Nothing Then Exit Property


        If String.IsNullOrEmpty(value) Then
          ' An empty or Nothing value removes the whole Script element, so a later get returns
          ' Nothing.
          scriptel.Remove()
        Else
          codeel.Value = value
        End If
      End Set
    End Property

    Public Overrides ReadOnly Property Id() As String
      Get
        'use this instead of 'Profile' for consistency when specifying types.
        'ie: specify SolbeLia.ObveVik.RootSection instead of SolbeLia.ObveVik.ProfileSection
        Return Me.GetType.Name.Substring(0, Me.GetType.Name.LastIndexOf("Section"))
      End Get
    End Property

    ''' <summary>
    ''' These accessors return the stored fields and do not search the element tree.
    ''' </summary>
    Public ReadOnly Property Variables() As VariablesSection
      Get
        Return Me._variables
      End Get
    End Property

    Public ReadOnly Property NumberGenerators() As NumberGeneratorsSection
      Get
        Return Me._numberGenerators
      End Get
    End Property

    Public ReadOnly Property SharedActivities() As SharedActivitiesSection
      Get
        Return Me._sharedActivities
      End Get
    End Property

    Public ReadOnly Property Connections() As ConnectionsSection
      Get
        Return Me._connections
      End Get
    End Property

    Public ReadOnly Property FileNames() As FileNamesSection
      Get
        Return Me._fileNames
      End Get
    End Property

    Public ReadOnly Property DirectoryNames() As DirectoryNamesSection
      Get
        Return Me._directoryNames
      End Get
    End Property

    Public ReadOnly Property Modes() As ModesSection
      Get
        Return Me._modes
      End Get
    End Property

    Public ReadOnly Property Lists() As ListsSection
      Get
        Return Me._lists
      End Get
    End Property

    Public ReadOnly Property Features() As FeaturesSection
      Get
        Return Me._features
      End Get
    End Property

#End Region

    Friend Sub ParseLegacyData()
      ' The snapshot fixes the set of children the loop visits before any child is parsed.
      Dim children = Me.Children.ToArray()

      ' Only the first FileNamesSection and DirectoryNamesSection are forced ahead of the others;
      ' the loop below skips both types, so each is parsed once.
      Dim fileNamesChild = Me.FindChildren(Of FileNamesSection)(Nothing).FirstOrDefault()
      If Not fileNamesChild Is Nothing Then fileNamesChild.ForceParseLegacyData()

      Dim directoryNamesChild = Me.FindChildren(Of DirectoryNamesSection)(Nothing).FirstOrDefault()
      If Not directoryNamesChild Is Nothing Then directoryNamesChild.ForceParseLegacyData()

      For Each child In children
        If Not TypeOf (child) Is FileNamesSection And Not TypeOf (child) Is DirectoryNamesSection Then
          child.ForceParseLegacyData()
        End If
      Next
    End Sub

    Public Overrides Sub CreateChildren()
      ' Elements are created first so every child has an element to build into.
      Me.CreateElements()

      'Create all our children, but then remove the Features element from our direct children
      For Each child In Me.Children.Except({Me._features}).ToArray()
        ' The array copy lets the children be enumerated while their elements are being changed.
        child.CreateChildren()
      Next

      Me._features.CreateChildren()

      'the features element always goes the last thing in our element
      Dim lastElement = Me.Element.<cw:Header>.FirstOrDefault()

      If Me._lists.Element.Parent Is Nothing Then
        ' Lists is placed right after Header only when it is not yet attached, so an existing
        ' position is kept.
        lastElement.AddAfterSelf(Me._lists.Element)
      End If

      If Not Me._features.Element.Parent Is Nothing Then
        ' Features is detached first so the add below never attaches it twice, and repeated calls
        ' leave it directly after Lists.
        Me._features.Element.Remove()
      End If


      Me._lists.Element.AddAfterSelf(Me._features.Element)

    End Sub

    ''' <summary>
    ''' The converters resolve variables by reference and by name, any profile section by reference,
    ''' and separators; each lookup runs against the tree at conversion time.
    ''' </summary>
    Private Function CreateExpressionConverters() As IEnumerable(Of Library.IExpressionPartConverter)
      Dim converters = New List(Of Library.IExpressionPartConverter)()
      converters.Add(New VariableReferenceConverter(Function(ref) Me.Variables.FindChild(Of VariableSection)(ref)))
      converters.Add(New VariableNameReferenceConverter(Function(ref) Me.Variables.FindVariableByName(ref)))
      converters.Add(New ProfileSectionConverter(Function(ref) Me.FindChild(Of ProfileSection)(ref)))
      converters.Add(New SeparatorConverter())
      Return converters
    End Function

    Public Function CreateProfileExpressionService() As Library.IExpressionService
      Return New Library.ExpressionService(Function()
                                             ' The lambda reads AllVariables whenever the service
                                             ' calls it, so the parts reflect the variables at
                                             ' that moment: one part per variable followed by a
                                             ' single "-" separator.
                                             Dim parts = New List(Of Library.ExpressionPart)()
                                             For Each v In Me.Variables.AllVariables
                                               parts.Add(New VariableSectionPart(v))
                                             Next
                                             parts.Add(New Library.SeparatorPart("-"))
                                             Return parts
                                           End Function,
                                           Function(ref) Me.FindChild(ref, False),
                                           CreateExpressionConverters())
    End Function
  End Class


End Namespace
