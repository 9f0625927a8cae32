' Describes one table column for the profile, whose cell value comes from a referenced variable or
' a nullable item property, and whose cell background can come from another variable. Each
' property reads and writes a named entry through TypedProperty, so the string key in the getter
' and setter must match. Every element behind a section gets a GUID Id, whether it is created new
' or loaded without one.
Imports System.ComponentModel
Imports <xmlns:cw="http://www.solbelia.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class VariableColumnSection
    Inherits UserDefinedProfileSection

#Region "Constructors"

    Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
      ' An element loaded without an Id attribute gets a fresh GUID string here, after the base
      ' constructor has taken the element, so the section always ends with an Id.
      If e.Attribute("Id") Is Nothing Then
        e.@Id = Guid.NewGuid.ToString
      End If
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

#End Region

#Region "Properties"

    ''' <summary>
    ''' Value source of the table cell
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("GeneralProperties")> _
    <IsProfileSectionReference()> _
    Public Property Variable() As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("Variable").TypedValue
      End Get
      Set(ByVal value As VariableSection)
        Me.TypedProperty(Of VariableSection)("Variable").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Value source of the table cell
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("GeneralProperties")> _
    <IsEditableProperty()> _
    Public Property ItemProperty() As Nullable(Of ItemProperty)
      Get
        ' The value is Nullable, so it can be Nothing when no item property is chosen, and callers
        ' must check HasValue before reading Value.
        Return Me.TypedProperty(Of Nullable(Of ItemProperty))("ItemProperty").TypedValue
      End Get
      Set(ByVal value As Nullable(Of ItemProperty))
        Me.TypedProperty(Of Nullable(Of ItemProperty))("ItemProperty").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Reference to a variable that holds the background color for this cell.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <Category("Behavior")> _
    <IsProfileSectionReference()> _
    Public Property CellBackgroundVariable() As VariableSection
      Get
        Return Me.TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue
      End Get
      Set(ByVal value As VariableSection)
        Me.TypedProperty(Of VariableSection)("CellBackgroundVariable").TypedValue = value
      End Set
    End Property

#End Region

#Region "Methods"

    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
      ' A new column element starts with only an Id attribute holding a fresh GUID string, and
      ' every other property stays unset until it is assigned.
      Dim e As XElement = <cw:VariableColumn Id=<%= Guid.NewGuid.ToString %>/>
      Return e
    End Function

#End Region


  End Class
End Namespace
