' Three nested container sections. TabsSection holds TabSection items, each TabSection holds
' GroupBoxSections, and each group box holds VariableInputSections. In each ParseLegacyData
' override, the base ParseLegacyData(Of T) helper receives the matching child elements (TabItem,
' GroupBox or Variable) and a label built from the name or header before base parsing runs.
' ToString prefixes the name of the enclosing UserInterfaceSection, or "?" when there is none.
Imports System.Xml.Linq
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class TabsSection
    Inherits UserInterfaceElementSection
    Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
      MyBase.New(parent, child)
    End Sub
    Friend Sub New()
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsEditableProperty>
    Public Property Name As String
      Get
        Return Me.Property("Name").Value
      End Get
      Set(value As String)
        Me.Property("Name").Value = value
      End Set
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' Turns each TabItem child into a TabSection; with Name "Main" the label is "Main tabs".
      ParseLegacyData(Of TabSection)(Me.Element.<cw:TabItem>, $"{Me.Name} tabs")
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:TabControl Id=<%= Guid.NewGuid().ToString() %>/>
      Return el
    End Function

    Public Overrides Function ToString() As String
      Dim u = Me.FindParent(Of UserInterfaceSection)()
      Dim un As String = "?"
      If u IsNot Nothing Then
        un = u.Name
      End If
      ' With interface "Orders" and Name "Main", this gives "Orders / Tabs Main".
      Return $"{un} / Tabs {Me.Name}"
    End Function
  End Class

  Public Class TabSection
    Inherits UserInterfaceElementSection

    Public Sub New(parent As ProfileSection, child As SerializedProfileSection)
      MyBase.New(parent, child)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    <IsEditableProperty>
    Public Property Header As String
      Get
        Return Me.Property("Header").Value
      End Get
      Set(value As String)
        Me.Property("Header").Value = value
      End Set
    End Property


    Protected Overrides Sub ParseLegacyData()
      ' Turns each GroupBox child into a GroupBoxSection; with Header "General" the label is
      ' "General Contents".
      ParseLegacyData(Of GroupBoxSection)(Me.Element.<cw:GroupBox>, $"{Me.Header} Contents")
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:TabItem Id=<%= Guid.NewGuid().ToString() %>/>
      Return el
    End Function

    Public Overrides Function ToString() As String
      Dim u = Me.FindParent(Of UserInterfaceSection)()
      Dim un As String = "?"
      If u IsNot Nothing Then
        un = u.Name
      End If
      ' Example: "Orders / Tab General", or "? / Tab General" outside any user interface.
      Return $"{un} / Tab {Me.Header}"
    End Function
  End Class

  Public Class GroupBoxSection
    Inherits UserInterfaceElementSection
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(parent As UserInterfaceSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub
    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub
    Public Sub New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property


    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property Header As String
      Get
        Return Me.Property("Header").Value
      End Get
      Set(value As String)
        Me.Property("Header").Value = value
      End Set
    End Property

    ''' <summary>
    ''' Stored as a typed Boolean property, unlike Header, which is read as a raw string value.
    ''' </summary>
    <IsEditableProperty>
    <PropertyCategory("GeneralProperties")>
    Public Property IsHeaderEnabled As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("IsHeaderEnabled").TypedValue = value
      End Set
    End Property

    Public Overrides ReadOnly Property DisplayName As String
      Get
        Return Me.Header
      End Get
    End Property

    Protected Overrides Sub ParseLegacyData()
      ' Turns each Variable child into a VariableInputSection, labelled from the header as in
      ' TabSection.
      Me.ParseLegacyData(Of VariableInputSection)(Me.Element.<cw:Variable>, $"{Me.Header} Contents")
      MyBase.ParseLegacyData()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Dim el As XElement = <cw:GroupBox Id=<%= Guid.NewGuid().ToString() %>/>
      Return el
    End Function

    Public Overrides Function ToString() As String
      Dim u = Me.FindParent(Of UserInterfaceSection)()
      Dim un As String = "?"
      If u IsNot Nothing Then
        un = u.Name
      End If
      Return $"{un} / GroupBox {Me.Header}"
    End Function
  End Class
End Namespace
