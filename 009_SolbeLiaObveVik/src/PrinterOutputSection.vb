' Describes a printer output section that keeps the printer, page setup and sheet filters as
' profile properties. PaperSize, PaperSource and Margins are stored as delimited strings and
' parsed back into System.Drawing.Printing objects on each read. PageSettings starts from the
' defaults of the printer named by PrinterName, which PrinterSettings builds anew on every access.
' It then overlays each saved value that is set. GetPotentialValuesFor supplies the choice lists
' for SheetSize and Classification, and ExportSheets is always True.
Imports System.Drawing.Printing
Imports SolbeLia.Interfaces.Cad
Imports <xmlns:cw="http://www.solbelia.com/Schemas/ObveVik/Profile.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    Public Class PrinterOutputSection
        Inherits PrintModeOutputSection

#Region "Constructors"

        Public Sub New(ByVal parent As ProfileSection, ByVal serializedSection As SerializedProfileSection)
            MyBase.New(parent, serializedSection)
        End Sub

        Friend Sub New(ByVal e As XElement)
            MyBase.New(e)
        End Sub

        Public Sub New()

        End Sub

#End Region

#Region "Overrides"

        Protected Overrides Function CreateElement() As XElement
            Return <cw:PrinterOutput Id=<%= Guid.NewGuid.ToString %>/>
        End Function

        Public Overrides Function GetHelpTopic(ByVal groupName As String) As Tuple(Of String, String)
            ' The General and Behavior groups share the print-mode help page and use an empty
            ' second item. Every other group defers to the base class.
            If {"General", "Behavior"}.Contains(groupName) Then Return New Tuple(Of String, String)("printmodeoutputsection.htm", "")
            Return MyBase.GetHelpTopic(groupName)
        End Function

        Public Overrides ReadOnly Property ExportSheets() As Boolean
            Get
                Return True
            End Get
        End Property

#End Region

#Region "Properties"

        <IsEditableProperty(), PropertyCategory("SheetHandling")>
        Public Property ExcludeSheetsFilter As String
            Get
                Return [Property]("ExcludeSheetsFilter").Value
            End Get
            Set(value As String)
                [Property]("ExcludeSheetsFilter").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("SheetHandling")>
        Public Property IncludeSheetsFilter As String
            Get
                Return [Property]("IncludeSheetsFilter").Value
            End Get
            Set(value As String)
                [Property]("IncludeSheetsFilter").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Printer")>
        Public Property PrinterName As String
            Get
                Return [Property]("PrinterName").Value
            End Get
            Set(value As String)
                [Property]("PrinterName").Value = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("PageSetup")>
        Public Property PaperSize As System.Drawing.Printing.PaperSize
            Get
                Dim s = [Property]("PaperSize").Value
                If String.IsNullOrEmpty(s) Then Return Nothing
                ' The stored format is "name;width;height;rawkind". For example, "Name;850;1100;1"
                ' gives the name "Name", width 850, height 1100 and RawKind 1.
                Dim parts = New Queue(Of String)(s.Split(";"c))
                ' A paper name that contains ";" splits into more than four parts, so the getter
                ' returns Nothing instead of throwing.
                If parts.Count <> 4 Then Return Nothing
                Dim name = parts.Dequeue
                Dim width = 0
                Dim height = 0
                Dim rawkind = 0
                ' A field that does not parse leaves 0, because TryParse sets its result to 0 on
                ' failure.
                Integer.TryParse(parts.Dequeue, width)
                Integer.TryParse(parts.Dequeue, height)
                Integer.TryParse(parts.Dequeue, rawkind)
                ' RawKind is not a constructor argument, so it is assigned afterwards.
                Return New System.Drawing.Printing.PaperSize(name, width, height) With {.RawKind = rawkind}
            End Get
            Set(value As System.Drawing.Printing.PaperSize)
                ' Nothing is stored as an empty string, which the getter maps back to Nothing.
                If value Is Nothing Then
                    [Property]("PaperSize").Value = String.Empty
                    Return
                End If
                ' The fields are written in the same order the getter dequeues them.
                [Property]("PaperSize").Value = String.Format("{0};{1};{2};{3}", value.PaperName, value.Width, value.Height, value.RawKind)
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("Printer")>
        Public Property PaperSource As System.Drawing.Printing.PaperSource
            Get
                Dim s = [Property]("PaperSource").Value
                If String.IsNullOrEmpty(s) Then Return Nothing
                Dim parts = New Queue(Of String)(s.Split(";"c))
                ' The stored format is "sourceName;rawKind", for example "Tray 1;257".
                If parts.Count <> 2 Then Return Nothing
                Dim source = New System.Drawing.Printing.PaperSource() With {.SourceName = parts.Dequeue}
                ' In VB, passing a property ByRef copies it in and out, so the parsed number is
                ' written back through the RawKind setter. A value that does not parse gives 0.
                Integer.TryParse(parts.Dequeue, source.RawKind)
                Return source
            End Get
            Set(value As System.Drawing.Printing.PaperSource)
                If value Is Nothing Then
                    [Property]("PaperSource").Value = String.Empty
                    Return
                End If
                [Property]("PaperSource").Value = String.Format("{0};{1}", value.SourceName, value.RawKind)
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("PageSetup")>
        Public Property Margins As System.Drawing.Printing.Margins
            Get
                Dim m = [Property]("Margins").Value
                'Seems we need to convert ";" to ","
                If m.Contains(";") Then m = m.Replace(";"c, ","c)
                If String.IsNullOrEmpty(m) Then Return Nothing
                ' MarginsConverter reads four comma-separated integers in the order left, right,
                ' top, bottom. With the invariant culture, "10;20;30;40" becomes "10,20,30,40"
                ' before it is parsed.
                Return DirectCast(New MarginsConverter().ConvertFromString(Nothing, System.Globalization.CultureInfo.InvariantCulture, m), System.Drawing.Printing.Margins)
            End Get
            Set(value As System.Drawing.Printing.Margins)
                If value Is Nothing Then
                    [Property]("Margins").Value = String.Empty
                    Return
                End If
                Dim converter = New MarginsConverter()
                ' The invariant culture writes commas no matter what the UI culture is. The getter
                ' also accepts the semicolon form.
                [Property]("Margins").Value = converter.ConvertToString(Nothing, System.Globalization.CultureInfo.InvariantCulture, value)
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("PageSetup")>
        Public Property Landscape As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("Landscape").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("Landscape").TypedValue = value
            End Set
        End Property

        <IsMultipleChoiceProperty(), PropertyCategory("SheetHandling")>
        Public Property SheetSize As DrawingSheetSize?
            Get
                ' Nothing means no sheet size is chosen. This matches the leading Nothing entry in
                ' the potential values.
                Return Me.TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue
            End Get
            Set(value As DrawingSheetSize?)
                Me.TypedProperty(Of DrawingSheetSize?)("SheetSize").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("PageSetup")>
        Public Property ScaleToFit As Boolean
            Get
                Return Me.TypedProperty(Of Boolean)("ScaleToFit").TypedValue
            End Get
            Set(value As Boolean)
                Me.TypedProperty(Of Boolean)("ScaleToFit").TypedValue = value
            End Set
        End Property

        <IsEditableProperty(), PropertyCategory("PageSetup")>
        Public Property DrawingColor As DrawingColor
            Get
                Return Me.TypedProperty(Of DrawingColor)("DrawingColor").TypedValue
            End Get
            Set(value As DrawingColor)
                Me.TypedProperty(Of DrawingColor)("DrawingColor").TypedValue = value
            End Set
        End Property

        Public ReadOnly Property PageSettings As System.Drawing.Printing.PageSettings
            Get
                ' PrinterSettings returns a new object for PrinterName, so these page settings are
                ' fresh on each access. Changes made here do not carry over to later reads.
                Dim ps = PrinterSettings.DefaultPageSettings
                Dim selectedPaperSize = Me.PaperSize
                ' Paper size, source and margins that are unset keep the printer's defaults.
                ' Landscape is always applied.
                If selectedPaperSize IsNot Nothing Then ps.PaperSize = selectedPaperSize
                ps.Landscape = Me.Landscape
                Dim selectedPaperSource = Me.PaperSource
                If selectedPaperSource IsNot Nothing Then ps.PaperSource = selectedPaperSource
                Dim selectedMargins = Me.Margins
                If selectedMargins IsNot Nothing Then ps.Margins = selectedMargins
                Return ps
            End Get
        End Property

        Public ReadOnly Property PrinterSettings As System.Drawing.Printing.PrinterSettings
            Get
                Return New System.Drawing.Printing.PrinterSettings() With {.PrinterName = Me.PrinterName}
            End Get
        End Property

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

#End Region

#Region "Potential Values"

        Friend Overrides Function GetPotentialValuesFor(ByVal prop As ProfileSectionProperty) As System.Collections.Generic.IEnumerable(Of Object)
            If prop.PropertyInfo.Name = "SheetSize" Then
                ' The choices are Nothing followed by each DrawingSheetSize value, boxed as
                ' Object.
                Dim values = [Enum].GetValues(GetType(DrawingSheetSize)).Cast(Of DrawingSheetSize)
                Dim list = values.Select(Function(s) CObj(s)).ToList
                list.Insert(0, Nothing)
                Return list
            End If
            If prop.PropertyInfo.Name = "Classification" Then
                Dim lst = CType(MyBase.GetPotentialValuesFor(prop), IEnumerable(Of ClassificationSectionBase))
                ' The Nothing entry is kept. Any other classification is kept only if it, or one
                ' of its parents, is a DrawingsClassificationSection.
                Return lst.Where(Function(c) If(c Is Nothing, True, c.FindParentOrSelf(Of DrawingsClassificationSection)() IsNot Nothing)).ToList
            End If
            Return MyBase.GetPotentialValuesFor(prop)
        End Function

#End Region

    End Class
End Namespace
