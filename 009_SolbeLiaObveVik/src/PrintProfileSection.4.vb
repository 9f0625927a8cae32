' Holds the settings of a print profile as typed named properties: background and visibility
' behaviour, model updating, pre-print checking, a total-count variable and the export order.
' During legacy upgrade, nested PdfOutput and DxfOutput elements become output sections in one
' shared "Outputs" group, and base parsing runs afterwards. CreateElement gives each new profile
' its own PrintProfile element with a fresh GUID Id.
Imports System.ComponentModel
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Runner
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class PrintProfileSection
    Inherits BatchModeProfileSection

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Protected Overrides Sub ParseLegacyData()
      Dim ns As XNamespace = "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"
      Dim pdfoutputname As XName = ns + "PdfOutput"
      Dim dxfoutputname As XName = ns + "DxfOutput"
      ' PDF outputs are parsed before DXF outputs, and both land in the same "Outputs" group, so
      ' this call order sets which kind is added first.
      Me.ParseLegacyData(Of PdfOutputSection)(Me.Element.Elements(pdfoutputname), "Outputs", Nothing)
      Me.ParseLegacyData(Of DxfOutputSection)(Me.Element.Elements(dxfoutputname), "Outputs", Nothing)
      ' The base class parses its legacy data only after both output kinds have been added.
      MyBase.ParseLegacyData()
    End Sub
    Protected Overrides Function CreateElement() As XElement
      Return <cw:PrintProfile Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property PrintInBackground() As Boolean
      Get
        Return TypedProperty(Of Boolean)("PrintInBackground").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("PrintInBackground").TypedValue = value
      End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty()>
    Public Property HideBackgroundProcess() As Boolean
      Get
        Return TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue = value
      End Set
    End Property

    <Category("Behavior")>
    <IsEditableProperty()>
    Public Property ForceUpdateModels() As Boolean
      Get
        Return TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Unlike the surrounding properties, this one carries neither IsEditableProperty nor a
    ''' Category attribute. It is still read and written through the same typed property store.
    ''' </summary>
    Public Property MaximizeBackgroundProcess() As Boolean
      Get
        Return TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property CheckBeforePrinting() As Boolean
      Get
        Return TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Holds a reference to a VariableSection object rather than a plain value. It has a Category
    ''' but no IsEditableProperty attribute.
    ''' </summary>
    <Category("Behavior")>
    Public Property TotalCountVariable() As VariableSection
      Get
        Return TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
      End Get
      Set(ByVal value As VariableSection)
        TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property ShowCountMultiplier() As Boolean
      Get
        Return TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue = value
      End Set
    End Property

    ''' <summary>
    ''' Stored through the same typed property mechanism as the flags, but its type is the
    ''' ExportOrder enumeration.
    ''' </summary>
    <IsEditableProperty()>
    <Category("Behavior")>
    Public Property ExportOrder() As ExportOrder
      Get
        Return TypedProperty(Of ExportOrder)("ExportOrder").TypedValue
      End Get
      Set(ByVal value As ExportOrder)
        TypedProperty(Of ExportOrder)("ExportOrder").TypedValue = value
      End Set
    End Property

  End Class
End Namespace
