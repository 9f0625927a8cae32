Imports System.ComponentModel
Imports System.Drawing.Printing
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
''' <summary>
''' Print output settings for a print mode: printer, paper size and tray, margins, orientation and
''' which sheets to print. Each value is kept as a named profile property, not a field.
''' </summary>
Public Class PrinterOutputSection
    Inherits PrintModeOutputSection

    ''' <summary>
    ''' Creates a new instance of a <see cref="PrinterOutputSection"/>.
    ''' </summary>
    ''' <param name="parent">The parent profile section un which this section will reside.</param>
    ''' <param name="serializedSection">The serialized section that was to be imported, or <c>Nothing</c> when creating a new instance.</param>
    Public Sub New(parent As ModesSection, serializedSection As SerializedProfileSection)
        MyBase.New(parent, serializedSection)
    End Sub

    ''' <summary>
    ''' Creates a new instance of a <see cref="PrinterOutputSection"/>.
    ''' </summary>
    ''' <param name="e">The serialized section contained in an <see cref="System.Xml.Linq.XElement"/> that is to be imported.</param>
    Friend Sub New(e As System.Xml.Linq.XElement)
        MyBase.New(e)
    End Sub

    Public Sub New()
        MyBase.New()
    End Sub

    ''' <inheritdoc/>
    Protected Overrides Function CreateElement() As System.Xml.Linq.XElement
        ' A new Guid is written as Id on every call, so each created element gets its own
        ' identifier. The element and the cw prefix share the profile schema namespace.
        Return New System.Xml.Linq.XElement(XName.Get("PrinterOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd"),
                                                New System.Xml.Linq.XAttribute(XName.Get("Id").LocalName, Guid.NewGuid.ToString),
                                                New System.Xml.Linq.XAttribute(System.Xml.Linq.XNamespace.Xmlns + "cw", XName.Get("PrinterOutput", "http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd").NamespaceName))
    End Function

    ''' <inheritdoc/>
    Public Overloads Overrides Function GetHelpTopic(groupName As String) As Tuple(Of String, String)
        ' The General and Behavior groups open the print mode output help page; every other group
        ' uses the base topic.
        Select Case groupName
            Case "General", "Behavior"
                Return New Tuple(Of String, String)("printmodeoutputsection.htm", "")

            Case Else
                Return MyBase.GetHelpTopic(groupName)
        End Select
    End Function

    ''' <summary>
    ''' Contains a filter specifying which sheets should <b>not</b> be included in the output.
    ''' </summary>
    ''' <seealso cref="IncludeSheetsFilter"/>
    <Category("SheetHandling")>
    <IsEditableProperty>
    Public Property ExcludeSheetsFilter As String
        Get
            Return Me.[Property](NameOf(ExcludeSheetsFilter)).Value
        End Get
        Set(value As String)
            Me.[Property](NameOf(ExcludeSheetsFilter)).Value = value
        End Set
    End Property

    ''' <summary>
    ''' Contains a filter specifying which sheets to include in the output.
    ''' </summary>
    ''' <seealso cref="ExcludeSheetsFilter"/>
    <IsEditableProperty>
    <Category("SheetHandling")>
    Public Property IncludeSheetsFilter As String
        Get
            Return Me.[Property](NameOf(IncludeSheetsFilter)).Value
        End Get
        Set(value As String)
            Me.[Property](NameOf(IncludeSheetsFilter)).Value = value
        End Set
    End Property

    ''' <summary>
    ''' The printer to use for printing.
    ''' </summary>
    <IsEditableProperty>
    <Category("Printer")>
    Public Property PrinterName As String
        Get
            Return Me.[Property](NameOf(PrinterName)).Value
        End Get
        Set(value As String)
            Me.[Property](NameOf(PrinterName)).Value = value
        End Set
    End Property

    ''' <summary>
    ''' The paper size to use.
    ''' </summary>
    <IsEditableProperty>
    <Category("PageSetup")>
    Public Property PaperSize As PaperSize
        Get
            ' Stored as "name;width;height;rawKind", for example "Letter;850;1100;1". An empty
            ' value means no paper size is chosen.
            Dim S As String = Me.[Property](NameOf(PaperSize)).Value
            If String.IsNullOrEmpty(S) Then
                Return Nothing
            End If
            Dim params As New Queue(Of String)(S.Split(";"c))
            ' Any field count other than four returns Nothing instead of a partial size. A paper
            ' name containing ';' therefore reads back as Nothing.
            If params.Count <> 4 Then Return Nothing

            Dim paperName As String = params.Dequeue
            Dim width As Integer = 0
            Dim height As Integer = 0
            Dim rawKind As Integer = 0
            ' Numbers that do not parse stay 0 rather than raising an error.
            Integer.TryParse(params.Dequeue, width)
            Integer.TryParse(params.Dequeue, height)
            Integer.TryParse(params.Dequeue, rawKind)
            Dim p As New PaperSize(paperName, width, height)
            ' RawKind is set after construction because the constructor only takes the name and
            ' the dimensions.
            p.RawKind = rawKind
            Return p
        End Get
        Set(value As PaperSize)
            If value Is Nothing Then
                Me.[Property](NameOf(PaperSize)).Value = String.Empty
            Else
                ' The field order must match the order the getter dequeues.
                Me.[Property](NameOf(PaperSize)).Value = $"{value.PaperName};{value.Width};{value.Height};{value.RawKind}"
            End If
        End Set
    End Property

    ''' <summary>
    ''' The paper souce (tray) to use.
    ''' </summary>
    <IsEditableProperty>
    <Category("Printer")>
    Public Property PaperSource As PaperSource
        Get
            Dim S As String = Me.[Property](NameOf(PaperSource)).Value
            If String.IsNullOrEmpty(S) Then
                Return Nothing
            End If
            ' Stored as "sourceName;rawKind". Anything but two fields returns Nothing.
            Dim params As New Queue(Of String)(S.Split(";"c))
            If params.Count <> 2 Then Return Nothing

            Dim ps As New PaperSource()
            ps.SourceName = params.Dequeue
            ' VB passes the property ByRef by copying it back after the call, so an unparsable
            ' kind sets RawKind to 0.
            Integer.TryParse(params.Dequeue, ps.RawKind)
            Return ps
        End Get
        Set(value As PaperSource)
            If value Is Nothing Then
                Me.[Property](NameOf(PaperSource)).Value = String.Empty
            Else
                Me.[Property](NameOf(PaperSource)).Value = $"{value.SourceName};{value.RawKind}"
            End If
        End Set
    End Property

    ''' <summary>
    ''' The paper margins to apply to the page.
    ''' </summary>
    <IsEditableProperty>
    <Category("PageSetup")>
    Public Property Margins As Margins
        Get
            Dim S As String = Me.[Property](NameOf(Margins)).Value
            ' Values saved with ';' are turned into the comma list that MarginsConverter reads
            ' with the invariant culture.
            If S.Contains(";") Then
                S = S.Replace(";"c, ","c)
            End If
            If String.IsNullOrEmpty(S) Then
                Return Nothing
            End If
            Dim conv As New MarginsConverter
            ' The invariant culture keeps stored text independent of the machine's list separator.
            ' "10,10,20,20" gives Left 10, Right 10, Top 20, Bottom 20.
            Return conv.ConvertFromString(Nothing, Globalization.CultureInfo.InvariantCulture, S)
        End Get
        Set(value As Margins)
            If value Is Nothing Then
                Me.[Property](NameOf(Margins)).Value = String.Empty
            Else
                Dim conv As New MarginsConverter
                ' Written with the same converter and culture the getter uses, so the value
                ' round-trips.
                Me.[Property](NameOf(Margins)).Value = conv.ConvertToString(Nothing, Globalization.CultureInfo.InvariantCulture, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Specifies whether the page should be in landscape orientation or not.
    ''' </summary>
    <Category("PageSetup")>
    <IsEditableProperty>
    Public Property Landscape As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(Landscape)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(Landscape)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' When specified only sheets of the specified size will be included for print.
    ''' </summary>
    <Category("SheetHandling")>
    <IsMultipleChoiceProperty>
    Public Property SheetSize As DrawingSheetSize?
        Get
            Return Me.TypedProperty(Of DrawingSheetSize?)(NameOf(SheetSize)).TypedValue
        End Get
        Set(value As DrawingSheetSize?)
            Me.TypedProperty(Of DrawingSheetSize?)(NameOf(SheetSize)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Indicates whether the drawing should be forced to fit on the page.
    ''' </summary>
    <Category("PageSetup")>
    <IsEditableProperty>
    Public Property ScaleToFit As Boolean
        Get
            Return Me.TypedProperty(Of Boolean)(NameOf(ScaleToFit)).TypedValue
        End Get
        Set(value As Boolean)
            Me.TypedProperty(Of Boolean)(NameOf(ScaleToFit)).TypedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Gets the <see cref="PageSettings"/> that corresponds to this <see cref="PrinterOutputSection"/>.
    ''' </summary>
    Public ReadOnly Property PageSettings As PageSettings
        Get
            'Start of with the default
            Dim ps = PrinterSettings.DefaultPageSettings
            'Now apply specific settings
            Dim size = Me.PaperSize
            ' Only a stored paper size, source or margins replaces the printer default. Nothing
            ' keeps the default.
            If Not size Is Nothing Then
                ps.PaperSize = size
            End If
            ' Landscape is always applied because a Boolean has no unset state.
            ps.Landscape = Me.Landscape
            Dim source = Me.PaperSource
            If Not source Is Nothing Then
                ps.PaperSource = source
            End If
            Dim pageMargins = Me.Margins
            If Not pageMargins Is Nothing Then
                ps.Margins = pageMargins
            End If
            Return ps
        End Get
    End Property

    ''' <summary>
    ''' Gets the <see cref="PrinterSettings"/> that corresponds to this <see cref="PrinterOutputSection"/>.
    ''' </summary>
    Public ReadOnly Property PrinterSettings As PrinterSettings
        Get
            ' A new PrinterSettings is built on every read, so PageSettings always starts from the
            ' named printer's current defaults.
            Dim ps As New PrinterSettings()
            ps.PrinterName = PrinterName
            Return ps
        End Get
    End Property

    ''' <summary>
    ''' The base class reads the sheet filters through these overrides.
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

    Friend Overrides Function GetPotentialValuesFor(prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
        Select Case prop.PropertyInfo.Name
            Case NameOf(SheetSize)
                ' A leading Nothing offers "no size filter" ahead of every DrawingSheetSize value.
                Dim allChoices As List(Of Object) = System.Enum.GetValues(GetType(DrawingSheetSize)).Cast(Of DrawingSheetSize).
                    Select(Function(s) DirectCast(s, Object)).ToList
                allChoices.Insert(0, Nothing)
                Return allChoices
            Case NameOf(Classification)
                Dim c As IEnumerable(Of ClassificationSectionBase) = DirectCast(MyBase.GetPotentialValuesFor(prop), IEnumerable(Of ClassificationSectionBase))
                ' Only classifications inside a DrawingsClassificationSection are offered, because
                ' printing works on drawing sheets. The Nothing entry is kept.
                c = c.Where(Function(sec) sec Is Nothing OrElse sec.FindParentOrSelf(Of DrawingsClassificationSection) IsNot Nothing).ToList
                Return c
            Case Else
                Return MyBase.GetPotentialValuesFor(prop)
        End Select
    End Function


End Class
End Namespace
