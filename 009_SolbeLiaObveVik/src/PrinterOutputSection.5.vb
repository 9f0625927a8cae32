' A printer output section that stores the printer name, paper size, paper source, margins,
' orientation, scaling, sheet size and a sheet exclude filter as string or typed profile
' properties. Paper size, paper source and margins are kept as text and rebuilt into
' System.Drawing.Printing objects on every read. PageSettings lays these over the default page
' settings of a new PrinterSettings for the stored printer. GetPotentialValuesFor supplies the
' choices an editor offers for sheet size and classification.
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library.Xml
Imports System.Xml.Linq
Imports <xmlns:cw="http://schemas.vendor.example/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class PrinterOutputSection
    Inherits PrintModeOutputSection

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
      Dim e As XElement = <cw:PrinterOutput Id=<%= Guid.NewGuid.ToString() %>/>
      Return e
    End Function

    Public Overrides Function GetHelpTopic(ByVal groupName As String) As Tuple(Of String, String)
      ' The General and Behavior groups share one help page, and other groups fall back to the
      ' base topic.
      If {"General", "Behavior"}.Contains(groupName) Then
        Return New Tuple(Of String, String)("printmodeoutputsection.htm", String.Empty)
      End If

      Return MyBase.GetHelpTopic(groupName)
    End Function

    <IsEditableProperty()>
    <Category("SheetHandling")>
    Public Property ExcludeSheetsFilter As String
      Get
        Return Me.Property("ExcludeSheetsFilter").Value
      End Get
      Set(value As String)
        Me.Property("ExcludeSheetsFilter").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("Printer")>
    Public Property PrinterName As String
      Get
        Return Me.Property("PrinterName").Value
      End Get
      Set(value As String)
        Me.Property("PrinterName").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("PageSetup")>
    Public Property PaperSize As PaperSize
      Get
        ' An empty or missing stored value means no paper size was chosen and reads as Nothing.
        Dim sizeSpec = Me.Property("PaperSize").Value
        If (String.IsNullOrEmpty(sizeSpec)) Then
          Return Nothing
        End If

        Dim tokens As New Queue(Of String)(sizeSpec.Split(";"c))

        ' The stored form is name;width;height;rawKind, as the setter writes it. Any other token
        ' count reads as Nothing.
        If (tokens.Count <> 4) Then
          Return Nothing
        End If

        Dim paperName = tokens.Dequeue()
        Dim width = 0
        Dim height = 0
        Dim rawSourceKind = 0
        ' Numbers that fail to parse stay 0 instead of raising. For example, "A4;827;abc;9" gives
        ' width 827, height 0 and RawKind 9.
        Integer.TryParse(tokens.Dequeue(), width)
        Integer.TryParse(tokens.Dequeue(), height)
        Integer.TryParse(tokens.Dequeue(), rawSourceKind)
        Dim result As New PaperSize(paperName, width, height)
        ' RawKind is set after construction because the name-and-size constructor does not take
        ' it.
        result.RawKind = rawSourceKind
        Return result
      End Get
      Set(value As PaperSize)
        If (value Is Nothing) Then
          Me.Property("PaperSize").Value = String.Empty
          Return
        End If
        ' Writes the four fields in the same semicolon order the getter dequeues them.
        Me.Property("PaperSize").Value = String.Format("{0};{1};{2};{3}", value.PaperName, value.Width, value.Height, value.RawKind)
      End Set
    End Property


    <Category("Printer")>
    <IsEditableProperty()>
    Public Property PaperSource As PaperSource
      Get
        Dim sourceSpec = Me.Property("PaperSource").Value

        If (String.IsNullOrEmpty(sourceSpec)) Then
          Return Nothing
        End If

        Dim tokens As New Queue(Of String)(sourceSpec.Split(";"c))

        ' Paper source is stored as name;rawKind, and any other shape reads as Nothing.
        If (tokens.Count <> 2) Then
          Return Nothing
        End If

        Dim source = New PaperSource()
        source.SourceName = tokens.Dequeue()
        Dim rawSourceKind As String = tokens.Dequeue()
        ' VB copies the parsed result back into the RawKind property, so an unparseable kind sets
        ' it to 0.
        Integer.TryParse(rawSourceKind, source.RawKind)
        Return source
      End Get
      Set(value As PaperSource)
        If (value Is Nothing) Then
          Me.Property("PaperSource").Value = String.Empty
          Return
        End If
        Me.Property("PaperSource").Value = String.Format("{0};{1}", value.SourceName, value.RawKind)
      End Set
    End Property

    <Category("PageSetup")>
    <IsEditableProperty()>
    Public Property Margins As Margins
      Get
        Dim marginsSpec = Me.Property("Margins").Value
        If (String.IsNullOrEmpty(marginsSpec)) Then
          Return Nothing
        End If
        ' The getter and setter both go through MarginsConverter, so the stored text is in that
        ' converter's format.
        Dim marginsConverter As New MarginsConverter()
        Return DirectCast(marginsConverter.ConvertFromString(marginsSpec), Margins)
      End Get
      Set(value As Margins)
        If (value Is Nothing) Then
          Me.Property("Margins").Value = String.Empty
          Return
        End If

        Dim marginsConverter As New MarginsConverter()
        ' Clearing margins with Nothing stores an empty string, which the getter reads back as
        ' Nothing.
        Me.Property("Margins").Value = marginsConverter.ConvertToString(value)

      End Set
    End Property

    <IsEditableProperty()>
    <Category("PageSetup")>
    Public Property Landscape As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("Landscape").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("Landscape").TypedValue = value
      End Set
    End Property

    <Category("SheetHandling")>
    <IsMultipleChoiceProperty()>
    Public Property SheetSize As DrawingSheetSize?
      Get
        Return Me.TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue
      End Get
      Set(value As DrawingSheetSize?)
        Me.TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue = value
      End Set
    End Property

    <Category("PageSetup")>
    <IsEditableProperty()>
    Public Property ScaleToFit As Boolean
      Get
        Return Me.TypedProperty(Of Boolean)("ScaleToFit").TypedValue
      End Get
      Set(value As Boolean)
        Me.TypedProperty(Of Boolean)("ScaleToFit").TypedValue = value
      End Set
    End Property


    Public ReadOnly Property PageSettings As PageSettings
      Get

        ' A new PrinterSettings is built on each read, so the returned page settings are a fresh
        ' object. Changing them does not touch the profile.
        Dim settings = Me.PrinterSettings
        Dim page = settings.DefaultPageSettings

        Dim sz = Me.PaperSize
        If (sz IsNot Nothing) Then
          ' Stored values replace the printer's defaults only when present. Missing paper size,
          ' source or margins leave the defaults, while Landscape is always applied.
          page.PaperSize = sz

        End If

        page.Landscape = Me.Landscape

        Dim source = Me.PaperSource
        If (source IsNot Nothing) Then
          page.PaperSource = source
        End If

        Dim pageMargins = Me.Margins
        If (pageMargins IsNot Nothing) Then
          page.Margins = pageMargins
        End If


        Return page

      End Get
    End Property

    Public ReadOnly Property PrinterSettings As PrinterSettings
      Get
        ' Only the printer name comes from the profile. Everything else keeps PrinterSettings
        ' defaults.
        Dim settings = New PrinterSettings()

        settings.PrinterName = Me.PrinterName

        Return settings
      End Get
    End Property

    Public Overrides ReadOnly Property ExcludeSheets As String
      Get
        Return Me.ExcludeSheetsFilter
      End Get
    End Property

    Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As IEnumerable(Of Object)

      ' Sheet size choices are every DrawingSheetSize value, with Nothing inserted first so the
      ' nullable property can be cleared.
      If (prop.PropertyInfo.Name = NameOf(SheetSize)) Then
        Dim potentialValues = System.Enum.GetValues(GetType(DrawingSheetSize)).Cast(Of DrawingSheetSize)().Select(Function(s) DirectCast(s, Object)).ToList()
        potentialValues.Insert(0, Nothing)
        Return potentialValues
      End If

      If (prop.PropertyInfo.Name = NameOf(Classification)) Then
        ' Classification choices are narrowed to those that are, or sit under, a drawings
        ' classification. The Nothing entry is kept so no classification stays selectable.
        Dim classifications As IEnumerable(Of ClassificationSectionBase) = DirectCast(MyBase.GetPotentialValuesFor(prop), IEnumerable(Of ClassificationSectionBase))
        classifications = classifications.Where(Function(c As ClassificationSectionBase)
                                                  If (c Is Nothing) Then
                                                    Return True
                                                  End If
                                                  Return c.FindParentOrSelf(Of DrawingsClassificationSection)() IsNot Nothing
                                                End Function).ToList()
        Return classifications
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function

  End Class

End Namespace
