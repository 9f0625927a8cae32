' Defines a user-defined mode that runs a SOLIDWORKS VBA macro. It stores the macro file, the
' module and procedure names, and an activity reference tagged "OnCommand". Each of these is a
' typed property on the section's XML element.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class MacroModeSection
  Inherits UserDefinedVisibilityModeSection

  ''' <summary>
  ''' The setter is empty, so assigning False is silently discarded and every read returns True.
  ''' </summary>
  Public Overrides Property ShowTableViewsByDefault As Boolean
    Get
      Return True
    End Get
    Set(value As Boolean)

    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsActivityReference("OnCommand")>
  Public Property Activity As ActivitySection
    Get
      Return Me.TypedProperty(Of ActivitySection)("Activity").TypedValue
    End Get
    Set(value As ActivitySection)
      Me.TypedProperty(Of ActivitySection)("Activity").TypedValue = value
    End Set
  End Property

  ''' <summary>
  ''' The attribute carries a standard file-dialog filter string for .swp macro files. The stored
  ''' value is a FileInfo rather than a path string.
  ''' </summary>
  <PropertyCategory("Behavior")>
  <IsFileInfoProperty("SOLIDWORKS VBA Macros (*.swp)|*.swp")>
  Public Property MacroFilePath As System.IO.FileInfo
    Get
      Return Me.TypedProperty(Of System.IO.FileInfo)("MacroFilePath").TypedValue
    End Get
    Set(value As System.IO.FileInfo)
      Me.TypedProperty(Of System.IO.FileInfo)("MacroFilePath").TypedValue = value
    End Set
  End Property

  <PropertyCategory("Behavior")>
  <IsEditableProperty()>
  Public Property MacroModuleName As String
    Get
      Return Me.TypedProperty(Of String)("MacroModuleName").TypedValue
    End Get
    Set(value As String)
      Me.TypedProperty(Of String)("MacroModuleName").TypedValue = value
    End Set
  End Property

  <IsEditableProperty()>
  <PropertyCategory("Behavior")>
  Public Property MacroProcedureName As String
    Get
      Return Me.TypedProperty(Of String)("MacroProcedureName").TypedValue
    End Get
    Set(value As String)
      Me.TypedProperty(Of String)("MacroProcedureName").TypedValue = value
    End Set
  End Property

  Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
    MyBase.New(parent, serializedSection)
  End Sub

  Friend Sub New(e As XElement)
    MyBase.New(e)
  End Sub

  Public Sub New()
  End Sub

  Protected Overrides Function CreateElement() As XElement
    Return <cw:MacroMode Id=<%= Guid.NewGuid.ToString %>/>
  End Function
End Class
End Namespace
