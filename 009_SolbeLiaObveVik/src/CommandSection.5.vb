Imports System.Xml.Linq
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' Represents a section that holds table commands.
  ''' </summary>
  ''' <remarks></remarks>
  Public Class CommandSection
    Inherits UserDefinedProfileSection

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the class and assigns a parent
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As TableViewsSection, ByVal serializedSection As SerializedProfileSection)
      ' The parent is typed as TableViewsSection, not as the TableCommandsSection container.
      MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class and assigns a source element
    ''' </summary>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Returns a value indicating the display name for the section.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DisplayName() As String
      Get
        ' Commands are listed under the same text that appears in the Commands list.
        Return Header
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the name of the command as it will appear in the 
    ''' Commands list.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("General Properties")> _
    <IsEditableProperty()>
    Public Property Header() As String
      Get
        ' Stored as an untyped string under the key "Header". Both DisplayName and the Commands
        ' list read it.
        Return Me.[Property]("Header").Value
      End Get
      Set(ByVal value As String)
        Me.[Property]("Header").Value = value
      End Set
    End Property


    ''' <summary>
    ''' Gets or sets a reference to an activity to perform when the command is invoked.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <IsActivityReference("OnCommand")> _
    <Category("Behavior")> _
    Public Property Activity() As ActivitySection
      Get
        ' The attribute key "OnCommand" differs from the stored key "Activity". Each must stay as
        ' it is in its own place.
        Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set(ByVal value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
    End Property

#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      ' The element name cw:Command matches the legacy children that TableCommandsSection
      ' converts, so new and converted commands share one element name.
      Dim e As XElement = <cw:Command Id=<%= Guid.NewGuid.ToString %>/>
      Return e
    End Function

#End Region

  End Class
End Namespace
