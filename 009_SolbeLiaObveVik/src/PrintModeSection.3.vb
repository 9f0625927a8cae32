' Defines a print mode entry of a profile, which decides by document type whether the mode is
' offered and upgrades older profile XML. Upgrading runs in a fixed order. First, nested
' PrintProfile elements become PrintProfileSection children. Next, a numbered "PrintMode" name is
' renamed. Last, the base class does its own legacy parsing. IsValidFor reads the four visibility
' flags, which are stored as typed named properties, so the mode appears only where its flag is
' on.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports System.Xml.Linq
Imports Microsoft.VisualBasic
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class PrintModeSection
    Inherits BatchProcessModeSection

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      ' A fresh GUID is generated for every new element, so two sections created one after another
      ' never share an Id.
      Return <cw:PrintMode Id=<%= Guid.NewGuid().ToString() %>/>
    End Function
    Protected Overrides Sub ParseLegacyData()
      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim printProfile = ns + "PrintProfile"
      ' Every PrintProfile child is parsed as a PrintProfileSection and filed under the "Print
      ' profiles" group.
      ParseLegacyData(Of PrintProfileSection)(Me.Element.Elements(printProfile), "Print profiles", Nothing)

      Dim nameAttr = Me.Element.Attribute("Name")
      If nameAttr IsNot Nothing Then
        If Not String.IsNullOrEmpty(nameAttr.Value) Then
          Dim namev = "PrintMode"
          ' Only names of the form "PrintMode" plus a numeric suffix are renamed: "PrintMode3"
          ' becomes "ExportMode3", while "PrintModeA" is kept. A bare "PrintMode" leaves an empty
          ' suffix, which IsNumeric rejects, so it is kept too.
          If nameAttr.Value.StartsWith(namev) Then
            Dim num = nameAttr.Value.Substring(namev.Length)
            If IsNumeric(num) Then
              nameAttr.Value = nameAttr.Value.Replace(namev, "ExportMode")
            End If
          End If
        End If
      End If

      ' Base legacy parsing runs last, so it already sees the child profiles and the rewritten
      ' name.
      MyBase.ParseLegacyData()
    End Sub

    <IsEditableProperty()>
    <Category("Visibility")>
    Public Property VisibleInParts() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInParts").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("VisibleInParts").TypedValue = value
      End Set
    End Property
    <Category("Visibility")>
    <IsEditableProperty()>
    Public Property VisibleInAssemblies() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("VisibleInAssemblies").TypedValue = value
      End Set
    End Property
    <Category("Visibility")>
    <IsEditableProperty()>
    Public Property VisibleInDrawings() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("VisibleInDrawings").TypedValue = value
      End Set
    End Property
    <Category("Visibility")>
    <IsEditableProperty()>
    Public Property VisibleInNoDocument() As Boolean
      Get
        Return TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("VisibleInNoDocument").TypedValue = value
      End Set
    End Property
    ''' <summary>
    ''' With no document, only VisibleInNoDocument counts. Otherwise Part, Assembly and Drawing each
    ''' map to their own flag.
    ''' </summary>
    Public Overrides Function IsValidFor(documentType As DocumentType?) As Boolean
      If Not documentType.HasValue Then
        Return VisibleInNoDocument ' return these only when we do not have a document
      End If
      Select Case documentType
        Case Global.SolbeLia.Interfaces.Cad.DocumentType.Part
          Return Me.VisibleInParts()
        Case Global.SolbeLia.Interfaces.Cad.DocumentType.Assembly
          Return Me.VisibleInAssemblies()
        Case Global.SolbeLia.Interfaces.Cad.DocumentType.Drawing
          Return Me.VisibleInDrawings()
      End Select
      ' Any DocumentType value other than the three handled above makes the mode unavailable.
      Return False
    End Function

  End Class
End Namespace
