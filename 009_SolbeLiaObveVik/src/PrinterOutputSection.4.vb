' Describes a printer output: the printer name, sheet include and exclude filters, paper size,
' paper source, margins, orientation, sheet size and scaling. PaperSize, PaperSource and Margins
' are kept as delimited strings and turned back into System.Drawing.Printing objects when read.
' PageSettings joins these together: it builds PrinterSettings for the named printer, takes its
' default page settings and overlays the stored values that parse. IncludeSheets and ExcludeSheets
' return the two filters. GetPotentialValuesFor supplies the SheetSize choices and limits
' Classification to drawing classifications.
Imports System.ComponentModel
Imports System.Drawing.Printing
Imports SolbeLia.ObveVik
Imports System.Globalization
Imports SolbeLia.Interfaces.Cad
Imports System.Xml.Linq
Imports SolbeLia.ObveVik.Runner
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

  Public Class PrinterOutputSection
    Inherits PrintModeOutputSection

    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
    End Sub

    Protected Overrides Function CreateElement() As XElement
      Return <cw:PrinterOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' The "General" and "Behavior" groups share one help page, with an empty second element. Every
    ''' other group falls back to the base topic.
    ''' </summary>
    Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
      Select Case groupName
        Case "General", "Behavior"
          Return New Tuple(Of String, String)("printmodeoutputsection.htm", "")
        Case Else
          Return MyBase.GetHelpTopic(groupName)
      End Select
    End Function

    <Category("SheetHandling")>
    <IsEditableProperty()>
    Public Property ExcludeSheetsFilter() As String
      Get
        Return [Property]("ExcludeSheetsFilter").Value
      End Get
      Set(ByVal value As String)
        [Property]("ExcludeSheetsFilter").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("SheetHandling")>
    Public Property IncludeSheetsFilter() As String
      Get
        Return [Property]("IncludeSheetsFilter").Value
      End Get
      Set(ByVal value As String)
        [Property]("IncludeSheetsFilter").Value = value
      End Set
    End Property

    <IsEditableProperty()>
    <Category("Printer")>
    Public Property PrinterName() As String
      Get
        Return [Property]("PrinterName").Value
      End Get
      Set(ByVal value As String)
        [Property]("PrinterName").Value = value
      End Set
    End Property
    <IsEditableProperty()>
    <Category("PageSetup")>
    Public Property PaperSize() As PaperSize
      Get
        ' An empty or missing value means no paper size, and PageSettings then keeps the printer
        ' default.
        Dim raw As String = [Property]("PaperSize").Value
        If String.IsNullOrEmpty(raw) Then
          Return Nothing
        Else
          ' Format is: name;width;height;pscapabilityid
          Dim pcp = New Queue(Of String)(raw.Split(";"c))
          ' The value must split into exactly four parts, or it is treated as unset. A paper name
          ' that contains a semicolon therefore makes the whole value unreadable.
          If pcp.Count <> 4 Then
            Return Nothing
          Else
            Dim name = pcp.Dequeue()
            Dim width = 0
            Dim height = 0
            Dim capId = 0
            ' TryParse leaves 0 when a field fails to parse. For example, "Custom;850;x;0" gives a
            ' size of 850 by 0 instead of failing.
            Integer.TryParse(pcp.Dequeue(), width)
            Integer.TryParse(pcp.Dequeue(), height)
            Integer.TryParse(pcp.Dequeue(), capId)
            Dim ps = New PaperSize(name, width, height)
            ps.RawKind = capId
            Return ps
          End If
        End If
      End Get
      Set(ByVal value As PaperSize)
        If value Is Nothing Then
          [Property]("PaperSize").Value = String.Empty
        Else
          ' Written in the same four-field order that the getter reads, so a value round-trips as
          ' long as the name has no semicolon.
          [Property]("PaperSize").Value = String.Format("{0};{1};{2};{3}", value.PaperName, value.Width, value.Height, value.RawKind)
        End If
      End Set
    End Property
    <IsEditableProperty()>
    <Category("Printer")>
    Public Property PaperSource() As PaperSource
      Get

        ' Uses the same scheme with two fields, for example "Tray 1;15" gives a source named "Tray
        ' 1" with RawKind 15. Any other field count yields Nothing.
        Dim raw As String = [Property]("PaperSource").Value
        If String.IsNullOrEmpty(raw) Then
          Return Nothing
        Else
          ' Format is: name;pscapabilityid
          Dim pcp = New Queue(Of String)(raw.Split(";"c))
          If pcp.Count <> 2 Then
            Return Nothing
          Else
            Dim ps = New PaperSource()
            ps.SourceName = pcp.Dequeue()
            Dim capId = pcp.Dequeue()
            ' On a failed parse, the ByRef property argument is copied back as 0, so RawKind
            ' becomes 0.
            Integer.TryParse(capId, ps.RawKind)
            Return ps
          End If
        End If
      End Get
      Set(ByVal value As PaperSource)
        If value Is Nothing Then
          [Property]("PaperSource").Value = String.Empty
        Else
          [Property]("PaperSource").Value = String.Format("{0};{1}", value.SourceName, value.RawKind)
        End If

      End Set
    End Property
    <IsEditableProperty()>
    <Category("PageSetup")>
    Public Property Margins() As Margins
      Get
        Dim raw As String = [Property]("Margins").Value
        ' Semicolons are turned into commas so that "10;10;20;20" and "10,10,20,20" both reach
        ' MarginsConverter in the comma form it reads under the invariant culture.
        If raw.Contains(";") Then
          raw = raw.Replace(";"c, ","c)
        End If
        If String.IsNullOrEmpty(raw) Then
          Return Nothing
        Else
          Dim mc = New MarginsConverter()
          Return DirectCast(mc.ConvertFromString(Nothing, CultureInfo.InvariantCulture, raw), Margins)
        End If
      End Get
      Set(ByVal value As Margins)
        If value Is Nothing Then
          [Property]("Margins").Value = String.Empty
        Else
          Dim mc As New MarginsConverter()
          ' Writing with the invariant culture produces comma-separated text, which the getter
          ' reads back directly.
          [Property]("Margins").Value = mc.ConvertToString(Nothing, CultureInfo.InvariantCulture, value)
        End If
      End Set
    End Property
    <Category("PageSetup")>
    <IsEditableProperty()>
    Public Property Landscape() As Boolean
      Get
        Return TypedProperty(Of Boolean)("Landscape").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("Landscape").TypedValue = value
      End Set
    End Property
    <IsMultipleChoiceProperty()>
    <Category("SheetHandling")>
    Public Property SheetSize() As DrawingSheetSize?
      Get
        Return TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue
      End Get
      Set(ByVal value As DrawingSheetSize?)
        TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue = value
      End Set
    End Property
    <Category("PageSetup")>
    <IsEditableProperty()>
    Public Property ScaleToFit() As Boolean
      Get
        Return TypedProperty(Of Boolean)("ScaleToFit").TypedValue
      End Get
      Set(ByVal value As Boolean)
        TypedProperty(Of Boolean)("ScaleToFit").TypedValue = value
      End Set
    End Property
    ''' <summary>
    ''' Every read builds a new PrinterSettings and takes its default page settings. Landscape is
    ''' always applied, while paper size, source and margins replace the printer defaults only when
    ''' their stored text parses.
    ''' </summary>
    Public ReadOnly Property PageSettings() As PageSettings
      Get
        Dim printer = Me.PrinterSettings()

        Dim settings = printer.DefaultPageSettings

        Dim size = Me.PaperSize()
        If size IsNot Nothing Then
          settings.PaperSize = size
        End If

        settings.Landscape = Me.Landscape

        Dim source = Me.PaperSource()
        If source IsNot Nothing Then
          settings.PaperSource = source
        End If

        Dim pageMargins = Me.Margins()
        If pageMargins IsNot Nothing Then
          settings.Margins = pageMargins
        End If

        Return settings
      End Get
    End Property
    ''' <summary>
    ''' Built fresh on each access and set only by name. All other printer settings stay at the
    ''' PrinterSettings defaults.
    ''' </summary>
    Public ReadOnly Property PrinterSettings() As PrinterSettings
      Get
        Dim printer = New PrinterSettings()
        printer.PrinterName = PrinterName
        Return printer
      End Get
    End Property


    ''' <summary>
    ''' The stored filter strings are passed through as the sheet-selection values the base class
    ''' exposes.
    ''' </summary>
    Public Overrides ReadOnly Property IncludeSheets As String
      Get
        Return IncludeSheetsFilter
      End Get
    End Property

    Public Overrides ReadOnly Property ExcludeSheets As String
      Get
        Return ExcludeSheetsFilter
      End Get
    End Property
    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
      If (prop.PropertyInfo.Name = "SheetSize") Then
        ' Lists every DrawingSheetSize value and puts Nothing at index 0, so the empty choice
        ' comes first.
        Dim sizes = (From s In System.Enum.GetValues(GetType(DrawingSheetSize)).Cast(Of DrawingSheetSize)() Select CObj(s)).ToList()
        sizes.Insert(0, Nothing)
        Return sizes
      ElseIf prop.PropertyInfo.Name = "Classification" Then
        ' Base choices are kept only if they are Nothing or sit under a
        ' DrawingsClassificationSection, either themselves or through a parent. Keeping Nothing
        ' preserves the "none" option.
        Dim values As IEnumerable(Of ClassificationSectionBase) = CType(MyBase.GetPotentialValuesFor(prop), IEnumerable(Of ClassificationSectionBase))
        values = values _
            .Where(Function(c)
                     If c Is Nothing Then
                       Return True
                     Else
                       Return c.FindParentOrSelf(Of DrawingsClassificationSection)() IsNot Nothing
                     End If
                   End Function) _
            .ToList()
        Return values
      End If
      Return MyBase.GetPotentialValuesFor(prop)
    End Function
  End Class
End Namespace
