' Builds the fixed branch of the classification tree under the Unclassified node, where each
' section maps to one named XML element in the cw namespace. Calling CreateChildren on the root
' wraps its Documents, Features and Items child elements as typed sections. Documents then wraps
' Models and Drawings, and Models wraps Parts and Assemblies. Each node reports its own
' ClassificationBitmask value. Documents and Models add format entries to the export list they get
' from their base class.
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
Public Class UnclassifiedClassificationSection
    Inherits FixedClassificationSection

    Friend Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub
    Friend Sub New()
        MyBase.New()
    End Sub
    ''' <inheritdoc/>
    Public Overrides Sub CreateChildren()
        ' Children are added from the XML child elements named Documents, Features and Items, in
        ' that order, and the base class adds its own children only after these.
        Me.AddChild(Of DocumentsClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Documents")))
        Me.AddChild(Of FeaturesClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Features")))
        Me.AddChild(Of ItemsClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Items")))
        MyBase.CreateChildren()
    End Sub
    ''' <summary>
    ''' The root reports Unclassified, and TemporaryClassificationSection below reports the same
    ''' value, so the bitmask alone does not tell the two apart.
    ''' </summary>
    Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
        Get
            Return Interfaces.Cad.ClassificationBitmask.Unclassified
        End Get
    End Property
    ''' <summary>
    ''' A newly created element carries only the cw namespace declaration and no Id attribute,
    ''' unlike the classification variable sections.
    ''' </summary>
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(GetXmlNamespace(cw).GetName("Unclassified"),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
End Class

Public Class DocumentsClassificationSection
    Inherits DocumentClassificationSection
    Friend Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub
    Friend Sub New()
        MyBase.New()
    End Sub
    Protected Overrides ReadOnly Property Index As Integer
        Get
            Return 3
        End Get
    End Property
    ''' <inheritdoc/>
    Public Overrides Sub CreateChildren()
        ' Models and Drawings are each read from the child element with the matching name before
        ' the base class adds its children.
        Me.AddChild(Of ModelsClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Models")))
        Me.AddChild(Of DrawingsClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Drawings")))
        MyBase.CreateChildren()
    End Sub
    Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
        Get
            Return Interfaces.Cad.ClassificationBitmask.Document
        End Get
    End Property
    ''' <inheritdoc/>
    Public Overrides Function ValidFileExportFormats() As IEnumerable(Of FileFormat)
        ' The cast requires the base class to return a List(Of FileFormat); any other IEnumerable
        ' would throw InvalidCastException here. The image and PDF formats are appended after the
        ' entries the base supplies.
        Dim formats = CType(MyBase.ValidFileExportFormats, List(Of FileFormat))
        formats.Add(New FileFormat("Adobe Illustrator Files", ".ai", ""))
        formats.Add(New FileFormat("Adobe Photoshop Files", ".psd", ""))
        formats.Add(New FileFormat("Adobe Portable Document Format", ".pdf", ""))
        formats.Add(New FileFormat("JPEG", ".jpg", ""))
        formats.Add(New FileFormat("Portable Network Graphics", ".png", ""))
        formats.Add(New FileFormat("Tif", ".tif", ""))
        Return formats
    End Function
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(GetXmlNamespace(cw).GetName("Documents"),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
End Class


Public Class TemporaryClassificationSection
    Inherits FixedClassificationSection

    ''' <summary>
    ''' This class has only a parameterless constructor, so it cannot be built around an existing
    ''' XElement, and it adds no children of its own.
    ''' </summary>
    Friend Sub New()
        MyBase.New()
    End Sub
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(GetXmlNamespace(cw).GetName("TemporaryClassification"),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
    Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
        Get
            Return Interfaces.Cad.ClassificationBitmask.Unclassified
        End Get
    End Property
End Class

Public Class ModelsClassificationSection
    Inherits DocumentClassificationSection
    Friend Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub
    Friend Sub New()
        MyBase.New()
    End Sub
    Protected Overrides ReadOnly Property Index As Integer
        Get
            Return 3
        End Get
    End Property
    ''' <inheritdoc/>
    Public Overrides Sub CreateChildren()
        ' Parts and Assemblies complete the chain Unclassified, Documents, Models, then Parts or
        ' Assemblies, with each level's CreateChildren filling the next level down.
        Me.AddChild(Of PartsClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Parts")))
        Me.AddChild(Of AssembliesClassificationSection)(Me.Element.Elements(GetXmlNamespace(cw).GetName("Assemblies")))
        MyBase.CreateChildren()
    End Sub
    Public Overrides ReadOnly Property ClassificationBitmask As SolbeLia.Interfaces.Cad.ClassificationBitmask
        Get
            Return Interfaces.Cad.ClassificationBitmask.Model
        End Get
    End Property
    ''' <inheritdoc/>
    Public Overrides Function ValidFileExportFormats() As IEnumerable(Of FileFormat)
        ' This uses the same List(Of FileFormat) cast as DocumentsClassificationSection, so the
        ' base must return a List here too. The model formats are appended to the base entries.
        Dim formats = CType(MyBase.ValidFileExportFormats, List(Of FileFormat))
        formats.Add(New FileFormat("3D Manufacturing Format", ".3mf", ""))
        formats.Add(New FileFormat("3D XML", ".3dxml", ""))
        formats.Add(New FileFormat("ACIS", ".sat", ""))
        formats.Add(New FileFormat("Additive Manufacturing File", ".amf", ""))
        formats.Add(New FileFormat("CATIA Graphics", ".cgr", ""))
        formats.Add(New FileFormat("HCG", ".hcg", ""))
        formats.Add(New FileFormat("HOOPS HSF", ".hsf", ""))
        ' The two IFC entries share the .ifc extension and differ only in the third argument,
        ' "2x3" versus "4". STEP AP203 and AP214 do the same with .step, so the extension alone
        ' does not pick a single entry.
        formats.Add(New FileFormat("IFC 2x3", ".ifc", "2x3"))
        formats.Add(New FileFormat("IFC 4", ".ifc", "4"))
        formats.Add(New FileFormat("IGES", ".igs", ""))
        formats.Add(New FileFormat("Microsoft XAML", ".xaml", ""))
        formats.Add(New FileFormat("Parasolid", ".x_t", ""))
        formats.Add(New FileFormat("Parasolid Binary", ".x_b", ""))
        formats.Add(New FileFormat("Polygon File Format", ".ply", ""))
        formats.Add(New FileFormat("STEP AP203", ".step", "AP203"))
        formats.Add(New FileFormat("STEP AP214", ".step", "AP214"))
        formats.Add(New FileFormat("STL", ".stl", ""))
        Return formats
    End Function
    Protected Overrides Function CreateElement() As XElement
        Return New XElement(GetXmlNamespace(cw).GetName("Models"),
                       New XAttribute(XNamespace.Xmlns + "cw", GetXmlNamespace(cw)))
    End Function
End Class
End Namespace
