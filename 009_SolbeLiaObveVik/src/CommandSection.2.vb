' Defines a profile section for a user command that is shown under its Header. The command can
' trigger an activity through the "OnCommand" reference or a custom action, and a DisableOnError
' flag is stored with it. All values are kept in the base class's property store by property name.
' CreateElement supplies the XML element used for a newly created section.
Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

  Public Class CommandSection
    Inherits UserDefinedProfileSection

    Public Sub New (parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New (parent, serializedSection)
    End Sub

    Friend Sub New (e As XElement)
      MyBase.New (e)
    End Sub

    Public Sub New ()
    End Sub

    ''' <summary>
    ''' Display text follows Header, so changing the header also changes how the command is listed.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName As String
      Get
        Return Me.Header
      End Get
    End Property

    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Header As String
      Get
        ' Header uses the untyped Property(...).Value string rather than a typed property.
        Return Me.Property("Header").Value
      End Get
      Set (value As String)
        Me.Property("Header").Value = value
      End Set
    End Property

    ''' <summary>
    ''' The activity is tagged with the "OnCommand" reference name.
    ''' </summary>
    <IsActivityReference("OnCommand")>
    <PropertyCategory("Behavior")>
    Public Property Activity As ActivitySection
      Get
        Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set (value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
    End Property

    <IsProfileSectionReference>
    <PropertyCategory("Behavior")>
    Public Property CustomAction As CustomActionSection
      Get
        Return Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue
      End Get
      Set (value As CustomActionSection)
        Me.TypedProperty(Of CustomActionSection)("CustomAction").TypedValue = value
      End Set
    End Property

    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property DisableOnError As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("DisableOnError").TypedValue
      End Get
      Set (value As Boolean)
        Me.TypedProperty(Of Boolean)("DisableOnError").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Creates a Command element in the profile namespace, with a new Guid string as Id and a "cw"
    ''' prefix declaration.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
      Dim ns As System.Xml.Linq.XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim e As XElement = New XElement(ns + "Command")
      e.Add(New XAttribute(XNamespace.None + "Id", Guid.NewGuid.ToString))
      e.Add(New XAttribute(XNamespace.Xmlns + "cw", ns))
      Return e
    End Function

  End Class

End Namespace
