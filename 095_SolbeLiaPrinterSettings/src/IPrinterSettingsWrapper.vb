' Describes a stored printer choice (printer, paper, paper source, orientation, scaling and an
' enabled flag), with paper and source held both as a RawKind and as a name, plus ShowDialog for
' editing them.
Imports System.Drawing.Printing


Public Interface IPrinterSettingsWrapper

#Region "Properties"
    Property RawKind() As Integer

    Property PrinterName() As String

    Property PaperName() As String

    Property Landscape() As Boolean

    Property Enabled() As Boolean
    Property ScaleToFit() As Boolean

    Property SourceRawKind() As Integer

    Property SourceName() As String
#End Region

#Region "Methods"
    Sub ShowDialog()

#End Region
End Interface
