Imports System.Xml.Linq
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  ''' <summary>
  ''' Represents a section that represents an expression input in the
  ''' user interface. The text value or the name of the variable bound to the
  ''' group is used as the header for the expression.
  ''' </summary>
  ''' <remarks>This is no longer used as of version 6.1
  ''' in favor of using a control that is bound to a variable.
  ''' </remarks>
  Public Class ExpressionGroupSection
    Inherits UserInterfaceElementSection

#Region "Constructors"

    ''' <summary>
    ''' Creates a new instance of the class and assigns a parent and a source element
    ''' </summary>
    ''' <param name="parent"></param>
    ''' <remarks></remarks>
    Public Sub New(ByVal parent As TabSection, ByVal serializedSection As SerializedProfileSection)
      ' A public constructor for a TabSection parent and a Friend one for a UserInterfaceSection
      ' parent. Only this assembly can attach the group directly to a user interface section.
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal parent As UserInterfaceSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of the class and assigns the source element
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
    ''' Gets or sets a reference to the text content variable
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <IsProfileSectionReference()>
    Public Property Variable() As VariableSection
      Get
        ' DisplayName ignores this variable and uses Header alone. The variable's name never
        ' appears as the display name.
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(ByVal value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Returns a value indicating if the section is a built-in section or not
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property IsBuiltinSection() As Boolean
      Get
        ' Always False: expression groups are user-defined.
        Return False
      End Get
    End Property

    ''' <summary>
    ''' Gets or sets a value indicating the header text for the expression.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks>You can put a plus, minus or hyphen in the name to display a built-in icon in the
    ''' expression control header.
    ''' </remarks>
    <IsEditableProperty()>
    Public Property Header() As String
      Get
        Return Me.[Property]("Header").Value
      End Get
      Set(ByVal value As String)
        Me.[Property]("Header").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Returns a value indicating the display name for this section
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Overrides ReadOnly Property DisplayName() As String
      Get
        ' Follows Header, so an unset Header gives no usable label.
        Return Header
      End Get
    End Property

#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      ' Each new element gets a fresh 36-character GUID text as Id.
      Dim e As XElement = <cw:ExpressionGroup Id=<%= Guid.NewGuid.ToString %>/>
      Return e
    End Function

#End Region

  End Class
End Namespace
