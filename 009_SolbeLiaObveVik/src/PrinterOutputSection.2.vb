Imports System.Drawing.Printing
Imports System.Globalization
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik
''' <summary>
''' Represents a section in the profile containing information about an output
''' section that is configured for printing.
''' </summary>
Public Class PrinterOutputSection
    Inherits SolbeLia.ObveVik.PrintModeOutputSection

    ''' <summary>
    ''' Creates a new section
    ''' </summary>
    ''' <param name="parent">The parent.</param>
    ''' <param name="serializedSection">The serialized section.</param>
    Public Sub New(parent As ProfileSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Initializes a new section.
    ''' </summary>
    ''' <param name="e"></param>
    Friend Sub New(e As XElement)
        MyBase.New(e)
    End Sub

    ''' <summary>
    ''' Creates a new section with no parent.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Creates the XElement that will be used to store the data for this object.
    ''' </summary>
    ''' <returns></returns>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' Each new section gets a fresh GUID as its Id. The element name PrinterOutput marks the
        ' section type in the stored XML.
        Return <cw:PrinterOutput Id=<%= Guid.NewGuid().ToString() %>/>
    End Function

    ''' <summary>
    ''' The General and Behavior groups share the print-mode output help page, with an empty second
    ''' value. Every other group falls back to the base lookup.
    ''' </summary>
    Public Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
        If {"General", "Behavior"}.Contains(groupName) Then
            Return New Tuple(Of String, String)("printmodeoutputsection.htm", "")
        End If
        Return MyBase.GetHelpTopic(groupName)
    End Function


#Region "Printing Properties"

    ''' <summary>
    ''' Gets or Sets the filter that specifies the sheets to be excluded (via normal extended filename filter)
    ''' </summary>
    ''' <value>The filter.</value>
    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property ExcludeSheetsFilter As String
        Get
            Return [Property]("ExcludeSheetsFilter").Value
        End Get
        Set(value As String)
            [Property]("ExcludeSheetsFilter").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the filter that specifies the sheets to be exported (via normal extended filename filter)
    ''' </summary>
    ''' <value>The filter.</value>
    <IsEditableProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property IncludeSheetsFilter As String
        Get
            Return [Property]("IncludeSheetsFilter").Value
        End Get
        Set(value As String)
            [Property]("IncludeSheetsFilter").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets which printer to use for printing.
    ''' </summary>
    ''' <value>The default printer.</value>
    <PropertyCategory("Printer")>
    <IsEditableProperty()>
    Public Property PrinterName As String
        Get
            Return [Property]("PrinterName").Value
        End Get
        Set(value As String)
            [Property]("PrinterName").Value = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the Papersize used for printing.
    ''' </summary>
    ''' <value>The size of the paper.</value>
    <PropertyCategory("PageSetup")>
    <IsEditableProperty()>
    Public Property PaperSize As PaperSize
        Get
            ' The paper size is stored as "Name;Width;Height;RawKind", the form the setter below
            ' writes. An empty value means no size is set and yields Nothing.
            Dim sPaperSize = [Property]("PaperSize").Value
            If String.IsNullOrEmpty(sPaperSize) Then Return Nothing
            'Parsing PaperSize.
            Dim data As New Queue(Of String)(sPaperSize.Split(";"c))
            ' A value that does not split into exactly four fields is treated as unset instead of
            ' raising an error.
            If (data.Count <> 4) Then
                Return Nothing
            End If
            Dim Name = data.Dequeue()
            Dim Width = 0
            Dim Height = 0
            Dim Rawkind = 0
            ' A field that is not an integer leaves 0, so "A4;x;1169;9" reads back with width 0.
            ' Width and height are in hundredths of an inch, so "A4;827;1169;9" gives 827 x 1169
            ' with RawKind 9.
            Integer.TryParse(data.Dequeue(), Width)
            Integer.TryParse(data.Dequeue(), Height)
            Integer.TryParse(data.Dequeue(), Rawkind)
            ' The three-argument constructor makes a custom size. RawKind is assigned afterwards
            ' so the stored kind comes back on a round trip.
            Dim ps = New PaperSize(Name, Width, Height)
            ps.RawKind = Rawkind
            Return ps
        End Get
        Set(value As PaperSize)
            If value Is Nothing Then
                [Property]("PaperSize").Value = String.Empty
            Else
                ' The field order and the ';' separator must match the parser above. Changing
                ' either makes existing profiles read back as Nothing.
                [Property]("PaperSize").Value = String.Format("{0};{1};{2};{3}", value.PaperName, value.Width, value.Height, value.RawKind)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets or sets the tray used for printing.
    ''' </summary>
    ''' <value>The paper tray.</value>
    <PropertyCategory("Printer")>
    <IsEditableProperty()>
    Public Property PaperSource As PaperSource
        Get
            Dim sPaperSource = [Property]("PaperSource").Value
            If String.IsNullOrEmpty(sPaperSource) Then Return Nothing
            'Parsing PaperSource.
            Dim data As New Queue(Of String)(sPaperSource.Split(";"c))
            ' The tray is stored as "SourceName;RawKind", and any other field count yields
            ' Nothing.
            If (data.Count <> 2) Then
                Return Nothing
            End If
            Dim Source As New PaperSource With {.SourceName = data.Dequeue()}
            Dim sKind = data.Dequeue()
            Dim Kind As Integer = Source.RawKind
            ' A kind that is not an integer ends up as RawKind 0.
            Integer.TryParse(sKind, Kind)
            Source.RawKind = Kind
            Return Source
        End Get
        Set(value As PaperSource)
            If value Is Nothing Then
                [Property]("PaperSource").Value = String.Empty
            Else
                [Property]("PaperSource").Value = String.Format("{0};{1}", value.SourceName, value.RawKind)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the page margins.
    ''' </summary>
    ''' <value>The margins.</value>
    <PropertyCategory("PageSetup")>
    <IsEditableProperty()>
    Public Property Margins As Margins
        Get
            Dim mc As New MarginsConverter
            Dim s = [Property]("Margins").Value
            ' Margins may be separated by ';' or ','. A ';' is turned into ',' because
            ' MarginsConverter parses a comma list under the invariant culture. For example,
            ' "100;100;50;50" becomes "100,100,50,50": left, right, top and bottom in hundredths
            ' of an inch.
            If s.Contains(";") Then s = s.Replace(";"c, ","c)
            If String.IsNullOrEmpty(s) Then Return Nothing
            Return CType(mc.ConvertFromString(Nothing, CultureInfo.InvariantCulture, s), Margins)

        End Get
        Set(value As Margins)
            If value Is Nothing Then
                [Property]("Margins").Value = String.Empty
            Else
                Dim mc As New MarginsConverter
                ' Writing with the invariant culture keeps the stored list comma-separated
                ' whatever the machine's list separator is, so it parses back on any locale.
                [Property]("Margins").Value = mc.ConvertToString(Nothing, CultureInfo.InvariantCulture, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Set whether the document must be printed in landscape mode.
    ''' </summary>
    ''' <value><c>true</c> if landscape; otherwise, <c>false</c>.</value>
    <PropertyCategory("PageSetup")>
    <IsEditableProperty()>
    Public Property Landscape As Boolean
        Get
            Return TypedProperty(Of Boolean)("Landscape").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("Landscape").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the sheet size filter to use for printing
    ''' </summary>
    ''' <value>The drawing sheet size (or null for no filtering).</value>
    <IsMultipleChoiceProperty()>
    <PropertyCategory("SheetHandling")>
    Public Property SheetSize As SolbeLia.Interfaces.Cad.DrawingSheetSize?
        Get
            Return TypedProperty(Of SolbeLia.Interfaces.Cad.DrawingSheetSize?)("SheetSize").TypedValue
        End Get
        Set(value As SolbeLia.Interfaces.Cad.DrawingSheetSize?)
            TypedProperty(Of SolbeLia.Interfaces.Cad.DrawingSheetSize?)("SheetSize").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets whether the drawing must be scaled to fit the printable area of the page.
    ''' </summary>
    ''' <value><c>true</c> if scale to fit; otherwise, <c>false</c>.</value>
    <PropertyCategory("PageSetup")>
    <IsEditableProperty()>
    Public Property ScaleToFit As Boolean
        Get
            Return TypedProperty(Of Boolean)("ScaleToFit").TypedValue
        End Get
        Set(value As Boolean)
            TypedProperty(Of Boolean)("ScaleToFit").TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' This option controls whether to print monochrome, in color, using gray or black/white drawing tones.
    ''' </summary>
    ''' <value>The drawing color.</value>
    <IsEditableProperty()>
    <PropertyCategory("PageSetup")>
    Public Property DrawingColor As SolbeLia.Interfaces.Cad.DrawingColor
        Get
            Return TypedProperty(Of SolbeLia.Interfaces.Cad.DrawingColor)("DrawingColor").TypedValue
        End Get
        Set(value As SolbeLia.Interfaces.Cad.DrawingColor)
            TypedProperty(Of SolbeLia.Interfaces.Cad.DrawingColor)("DrawingColor").TypedValue = value
        End Set
    End Property

#End Region

    ''' <summary>
    ''' Builds the page settings using the data in current object.
    ''' </summary>
    ''' <returns>System.Drawing.Printing.PageSettings.</returns>
    Public ReadOnly Property PageSettings As PageSettings
        Get

            ' This starts from the chosen printer's defaults, so a size, tray or margins left
            ' unset keep the printer's own values. Landscape is always applied.
            Dim settings = PrinterSettings.DefaultPageSettings
            Dim ps = Me.PaperSize
            If ps IsNot Nothing Then
                settings.PaperSize = ps
            End If
            settings.Landscape = Me.Landscape
            Dim pc = Me.PaperSource
            If pc IsNot Nothing Then
                settings.PaperSource = pc
            End If
            Dim margins = Me.Margins
            If margins IsNot Nothing Then
                settings.Margins = margins
            End If
            Return settings
        End Get
    End Property

    Public ReadOnly Property PrinterSettings As PrinterSettings
        Get
            ' A new PrinterSettings is built on every call, so changes made to a returned object
            ' are not kept in this section.
            Dim ps As New PrinterSettings With {.PrinterName = Me.PrinterName}
            Return ps
        End Get
    End Property

    ''' <summary>
    ''' Gets  the filters used to include sheets.
    ''' </summary>
    ''' <value>The include sheets.</value>
    Public Overrides ReadOnly Property IncludeSheets As String
        Get
            ' The base class reads the sheet filters through these overrides, which expose the
            ' editable filter properties.
            Return IncludeSheetsFilter
        End Get
    End Property

    ''' <summary>
    ''' Gets the filters used to ignore sheets.
    ''' </summary>
    ''' <value>The exclude sheets.</value>
    Public Overrides ReadOnly Property ExcludeSheets As String
        Get
            Return ExcludeSheetsFilter
        End Get
    End Property

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case "SheetSize"
                'Returns a list of all known millimetric sheet sizes.
                Dim l = (From s As SolbeLia.Interfaces.Cad.DrawingSheetSize In [Enum].GetValues(GetType(SolbeLia.Interfaces.Cad.DrawingSheetSize))
                         Select CType(s, Object)).ToList
                ' Nothing goes first so the list offers no filtering, matching the nullable
                ' SheetSize.
                l.Insert(0, Nothing)
                Return l
            Case "Classification"
                Dim e = CType(MyBase.GetPotentialValuesFor(prop), IEnumerable(Of ClassificationSectionBase))
                ' Only classifications at or below a DrawingsClassificationSection remain, plus
                ' the Nothing entry that clears the choice.
                e = (From c In e Where c Is Nothing OrElse c.FindParentOrSelf(Of DrawingsClassificationSection)() IsNot Nothing).ToList
                Return e
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select

    End Function
End Class
End Namespace
