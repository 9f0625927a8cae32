' Defines the profile section for a mode tied to a SOLIDWORKS VBA macro file. It holds the
' activity that triggers the mode, the macro file, and the module and procedure names inside it.
' Each setting is read and written through a typed, named property of the section's XML-backed
' store, so the string keys must match the stored property names. Like the other mode sections, it
' can be built from a parent and serialized data, from an existing element, or empty with a new
' element.
Imports System.Xml.Linq
Imports System.IO
Imports System.ComponentModel
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class MacroModeSection
    Inherits ModeSection

    ''' <summary>
    ''' This always reports True and the setter discards its value, so table views cannot be turned
    ''' off for this mode.
    ''' </summary>
    Public Overrides Property ShowTableViewsByDefault As Boolean
      Get
        Return True
      End Get
      Set

      End Set
    End Property

    ''' <summary>
    ''' Only activities referenced as "OnCommand" are offered for this property.
    ''' </summary>
    <IsActivityReference("OnCommand")>
    <Category("Behavior")>
    Public Property Activity As ActivitySection
      Get
        ' The activity is held as a typed ActivitySection value under the key Activity, so it
        ' points at another section rather than copying its settings.
        Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
      End Get
      Set(value As ActivitySection)
        Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' The filter string limits file selection to .swp macro files.
    ''' </summary>
    <IsFileInfoProperty("SOLIDWORKS VBA Macros (*.swp)|*.swp")>
    <Category("Behavior")>
    Public Property MacroFilePath As FileInfo
      Get
        ' The path is read and written as a FileInfo through the typed property named
        ' MacroFilePath.
        Return Me.TypedProperty(Of FileInfo)("MacroFilePath").TypedValue
      End Get
      Set(value As FileInfo)
        Me.TypedProperty(Of FileInfo)("MacroFilePath").TypedValue = value
      End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty()>
    Public Property MacroModuleName As String
      Get
        ' Module and procedure names are plain editable strings, stored separately from the file
        ' path.
        Return Me.TypedProperty(Of String)("MacroModuleName").TypedValue
      End Get
      Set(value As String)
        Me.TypedProperty(Of String)("MacroModuleName").TypedValue = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property MacroProcedureName As String
      Get
        Return Me.TypedProperty(Of String)("MacroProcedureName").TypedValue
      End Get
      Set(value As String)
        Me.TypedProperty(Of String)("MacroProcedureName").TypedValue = value
      End Set
    End Property

    Public Sub New(ByVal parent As ModesSection, ByVal serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(ByVal e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' Each newly created element carries a freshly generated Guid as its Id.
      Dim e As XElement = <cw:MacroMode Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function

  End Class

End Namespace
