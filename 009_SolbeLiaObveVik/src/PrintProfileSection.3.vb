' Describes a batch print mode: a set of behavior switches and a reference to a total-count
' variable, each stored by name through TypedProperty. Legacy PdfOutput and DxfOutput child
' elements are moved under an "Outputs" group before the base class's own legacy parsing runs. A
' newly created print profile element gets a fresh Guid Id and the cw namespace declaration.
Imports SolbeLia.Interfaces.Cad
Imports System.ComponentModel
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
            MyBase.New()
        End Sub


        Protected Overrides Sub ParseLegacyData()
            'Get all children derived from PrintOutputBase
            Dim pdfOutputSelector = GetXmlNamespace(cw) + "PdfOutput"
            Dim dxfOutputSelector = GetXmlNamespace(cw) + "DxfOutput"
            ' PDF outputs are parsed before DXF outputs, and both go under the same "Outputs"
            ' name.
            Me.ParseLegacyData(Of PdfOutputSection)(Me.Element.Elements(pdfOutputSelector), "Outputs")
            Me.ParseLegacyData(Of DxfOutputSection)(Me.Element.Elements(dxfOutputSelector), "Outputs")

            ' The base class's legacy parsing runs only after both output kinds have been handled.
            MyBase.ParseLegacyData()
        End Sub


        Protected Overrides Function CreateElement() As XElement
            Return New XElement(GetXmlNamespace(cw) + "PrintProfile",
                                New XAttribute("Id",
                                               Guid.NewGuid.ToString),
                                New XAttribute(XNamespace.Xmlns + "cw",
                                               GetXmlNamespace(cw).NamespaceName))
        End Function

        <IsEditableProperty, Category("Behavior")>
        Public Property PrintInBackground As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("PrintInBackground").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("PrintInBackground").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property HideBackgroundProcess As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("HideBackgroundProcess").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property ForceUpdateModels As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ForceUpdateModels").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' This flag carries no IsEditableProperty or Category attribute, unlike the other behavior
        ''' flags.
        ''' </summary>
        Public Property MaximizeBackgroundProcess As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("MaximizeBackgroundProcess").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property CheckBeforePrinting As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("CheckBeforePrinting").TypedValue = value
            End Set
        End Property

        ''' <summary>
        ''' This holds a reference to a VariableSection rather than a value, and it is marked with
        ''' Category only, without IsEditableProperty.
        ''' </summary>
        <Category("Behavior")>
        Public Property TotalCountVariable As VariableSection
            Get
                Return Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue
            End Get
            Set(value As VariableSection)
                Me.TypedProperty(Of VariableSection)("TotalCountVariable").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property ShowCountMultiplier As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ShowCountMultiplier").TypedValue = value
            End Set
        End Property

        <IsEditableProperty, Category("Behavior")>
        Public Property ExportOrder As ExportOrder
            Get
                Return Me.TypedProperty(Of ExportOrder)("ExportOrder").TypedValue
            End Get
            Set(value As ExportOrder)
                Me.TypedProperty(Of ExportOrder)("ExportOrder").TypedValue = value
            End Set
        End Property
    End Class
End Namespace
