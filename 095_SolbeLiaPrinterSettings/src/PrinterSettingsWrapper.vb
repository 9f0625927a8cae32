' Keeps a printer choice, paper size, paper source and orientation as plain serializable fields
' and lets the user edit them through a Windows Forms page setup dialog. The dialog, PageSettings
' and PrinterSettings objects are not serialized and are rebuilt on demand. ShowDialog discards
' and recreates them, InitSettingsByProperties pushes the stored fields into them, and on OK the
' dialog's selections are copied back into the fields. Stored values are matched against the
' installed printers by name and against the selected printer's paper sizes and sources by
' RawKind, and failures are gathered into one ApplicationException. Dispose releases the dialog.
Imports System.Drawing
Imports System.Text.StringBuilder
Imports System.Windows.Forms


<Serializable(), System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.None)>
Public Class PrinterSettingsWrapper
    Implements IPrinterSettingsWrapper
    Implements IDisposable

#Region "Members"

    ''' <summary>
    ''' These runtime objects are rebuilt by the constructor and CreateDialog rather than
    ''' serialized; only the plain fields from _rawKind on carry the stored choice.
    ''' </summary>
    <NonSerialized()> _
    Private _pageSettings As System.Drawing.Printing.PageSettings = New _
        System.Drawing.Printing.PageSettings()

    <NonSerialized()> _
    Private _pageSetupDialog As PageSetupDialog = Nothing

    <NonSerialized()> _
    Private _printerSettings As System.Drawing.Printing.PrinterSettings = Nothing

    ''' <summary>
    ''' -1 is compared like any other RawKind; if no paper size of the selected printer reports it,
    ''' the printer's default size is left in place, and the same holds for _sourceKind.
    ''' </summary>
    Private _rawKind As Integer = -1
    Private _printerName As String = ""
    Private _paperName As String = ""
    ''' <summary>
    ''' New instances start in landscape, and InitSettingsByProperties applies this even when the
    ''' printer name is not found.
    ''' </summary>
    Private _landscape As Boolean = True
    Private _enabled As Boolean = False
    Private _sourceKind As Integer = -1
    Private _sourceName As String = ""
    Private _scaleToFit As Boolean = False
#End Region
#Region "Construction"
    ''' <summary>
    ''' Builds the dialog objects and tries to apply the field defaults; any failure is swallowed so
    ''' construction always completes, leaving system defaults for whatever could not be set.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        _pageSetupDialog = New PageSetupDialog()
        _pageSetupDialog.AllowMargins = False
        _pageSettings = New System.Drawing.Printing.PageSettings()
        _printerSettings = New System.Drawing.Printing.PrinterSettings()
        Try
            InitSettingsByProperties()
        Catch ex As Exception
        End Try
        ' The dialog is wired to the settings objects only after they are initialized, so it shows
        ' the applied values.
        _pageSetupDialog.PageSettings = _pageSettings
        _pageSetupDialog.PrinterSettings = _printerSettings
    End Sub

    ''' <summary>
    ''' Disposes and drops the dialog; a failure while disposing is only written to debug output,
    ''' and the field is cleared either way so a later CreateDialog starts fresh.
    ''' </summary>
    Private Sub ReleaseDialog()
        Try
            If _pageSetupDialog IsNot Nothing Then
                _pageSetupDialog.Dispose()
            End If
        Catch ex As Exception
            Debug.WriteLine(ex.Message)
            Debug.WriteLine(ex.StackTrace)
        End Try
        _pageSetupDialog = Nothing
    End Sub

    ''' <summary>
    ''' Fresh PageSettings and PrinterSettings are created each time so the dialog starts from
    ''' operating system defaults before stored values are applied; a PrinterSettings object handed
    ''' out earlier is no longer the one the dialog edits.
    ''' </summary>
    Private Sub CreateDialog()
        _pageSetupDialog = New PageSetupDialog()
        _pageSetupDialog.AllowMargins = False
        _pageSettings = New System.Drawing.Printing.PageSettings()
        _printerSettings = New System.Drawing.Printing.PrinterSettings()

        _pageSetupDialog.PageSettings = _pageSettings
        _pageSetupDialog.PrinterSettings = _printerSettings
    End Sub
#End Region
#Region "Events"

    ''' <summary>
    ''' Raised only by the PrinterSettings property setter, not when ShowDialog or
    ''' InitSettingsByProperties change the settings.
    ''' </summary>
    Public Event PrinterSettingsChanged As System.EventHandler

    Protected Overridable Sub OnPrinterSettingsChanged(ByVal e As System.EventArgs)
        RaiseEvent PrinterSettingsChanged(Me, e)
    End Sub

#End Region
#Region "Properties"

    <System.Xml.Serialization.XmlIgnore()> _
    Public Overridable Property PrinterSettings() As System.Drawing.Printing.PrinterSettings
        Get
            Return _printerSettings
        End Get

        Set(ByVal value As System.Drawing.Printing.PrinterSettings)
            ' Assigning the same instance does nothing and raises no event; a different instance
            ' replaces the one the dialog edits.
            If _printerSettings Is value Then
                Exit Property
            End If
            _printerSettings = value
            If Not (_pageSetupDialog Is Nothing) Then
                _pageSetupDialog.PrinterSettings = _printerSettings
            End If
            OnPrinterSettingsChanged(EventArgs.Empty)
        End Set
    End Property
    ''' <summary>
    ''' Plain flag; neither ShowDialog nor InitSettingsByProperties reads or changes it.
    ''' </summary>
    Public Property Enabled() As Boolean Implements IPrinterSettingsWrapper.Enabled
        Get
            Return _enabled
        End Get
        Set(ByVal value As Boolean)
            _enabled = value
        End Set
    End Property

    ''' <summary>
    ''' Pushes the stored fields into the current PageSettings and PrinterSettings. Paper size and
    ''' source are applied only when _printerName exactly and case-sensitively matches an installed
    ''' printer; otherwise only orientation is set. Each failed assignment is recorded and
    ''' processing continues, so one ApplicationException at the end carries all messages.
    ''' </summary>
    Public Sub InitSettingsByProperties()
        Dim errorReport As New System.Text.StringBuilder()
        Dim hasError As Boolean = False
        Dim touched As Boolean = False
        ' An upper bound of Count - 1 sizes the array to exactly Count items; with no printers
        ' installed it is empty and the loop does nothing.
        Dim installedPrinters(System.Drawing.Printing.PrinterSettings.InstalledPrinters.Count - 1) As String
        Dim i As Integer
        System.Drawing.Printing.PrinterSettings.InstalledPrinters.CopyTo(installedPrinters, 0)

        For Each s As String In installedPrinters
            If s.Equals(_printerName) Then
                touched = True
                Debug.WriteLine("Setting printer name")
                Try
                    _printerSettings.PrinterName = _printerName
                Catch exp1 As Exception
                    errorReport.Append("Could not set paper size: ")
                    errorReport.Append(exp1.Message)
                    errorReport.Append(vbNewLine)
                    hasError = True
                End Try
                Debug.WriteLine(_printerSettings.PrinterName, "Printer name")
                Dim paperSize As System.Drawing.Printing.PaperSize
                Dim paperSource As System.Drawing.Printing.PaperSource
                ' All sizes are scanned without stopping, so if several report the stored RawKind
                ' the last one wins; for example, stored 5 with sizes reporting 1, 5, 5 leaves the
                ' third assigned.
                For Each paperSize In _printerSettings.PaperSizes
                    i = paperSize.RawKind
                    If i.Equals(_rawKind) Then
                        Debug.WriteLine("Setting paper size raw kind")
                        Try
                            _pageSettings.PaperSize = paperSize
                        Catch exp2 As Exception
                            errorReport.Append("Could not set paper size: ")
                            errorReport.Append(exp2.Message)
                            errorReport.Append(vbNewLine)
                            hasError = True
                        End Try
                        ' Reads back the current size, which after a failed assignment is still
                        ' the previous one.
                        Debug.WriteLine(_pageSettings.PaperSize.RawKind, "Paper raw kind")
                    End If
                Next

                For Each paperSource In _printerSettings.PaperSources
                    i = paperSource.RawKind
                    If i.Equals(_sourceKind) Then
                        Debug.WriteLine("Setting source raw kind")
                        Try
                            _pageSettings.PaperSource = paperSource
                        Catch exp3 As Exception
                            errorReport.Append("Could not set paper source: ")
                            errorReport.Append(exp3.Message)
                            errorReport.Append(vbNewLine)
                            hasError = True
                        End Try
                        Debug.WriteLine(_pageSettings.PaperSource.RawKind, "Source raw kind")
                    End If
                Next

            End If
        Next

        Try
            _pageSettings.Landscape = _landscape
        Catch exp4 As Exception
            errorReport.Append("Could not set orientation: ")
            errorReport.Append(exp4.Message)
            errorReport.Append(vbNewLine)
            hasError = True
        End Try

        If Not errorReport.ToString.Equals("") Then
            Debug.WriteLine("##### ErrorReport #####")
            Debug.WriteLine(errorReport.ToString)
        End If
        If hasError Then
            ' Thrown only after every attempt, so each setting that did succeed stays applied.
            Throw New System.ApplicationException(errorReport.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Setting this or the other stored properties only records the value; it takes effect at the
    ''' next InitSettingsByProperties or ShowDialog.
    ''' </summary>
    Public Property RawKind() As Integer Implements IPrinterSettingsWrapper.RawKind
        Get
            Return _rawKind
        End Get

        Set(ByVal Value As Integer)
            _rawKind = Value
        End Set
    End Property

    ''' <summary>
    ''' Rebuilds the dialog, applies stored values, shows it, and on OK copies the user's selections
    ''' back into the fields; the dialog is always released afterwards, while the settings objects
    ''' stay reachable through PrinterSettings.
    ''' </summary>
    Sub ShowDialog() Implements IPrinterSettingsWrapper.ShowDialog
        ReleaseDialog()
        CreateDialog()
        Try
            InitSettingsByProperties()
        Catch ex As ApplicationException
            Debug.WriteLine(ex.Message)
            Dim msg As New System.Text.StringBuilder
            msg.AppendLine("Could not set all current printer settings to the dialog.")
            msg.AppendLine("The dialog will contain default settings initialized by ")
            msg.AppendLine("your operating system. If you select ""Cancel"" in the ")
            msg.AppendLine("Page setup dialog the current settings will not be overriden.")
            MessageBox.Show(msg.ToString, "Note!")
            ' Recreating discards any partly applied values so the dialog shows only system
            ' defaults, as the message says.
            ReleaseDialog()
            CreateDialog()
        End Try
        Dim b As Boolean = False
        Try
            Dim dr As DialogResult
            Try
                dr = _pageSetupDialog.ShowDialog
                ' b separates a failure to show the dialog (False) from a failure while copying
                ' its results (True).
                b = True
                ' OK is 1 and Cancel is 2, so OK And OK gives 1 and passes, while Cancel And OK
                ' gives 0 and leaves every field unchanged.
                If (dr And DialogResult.OK) = DialogResult.OK Then
                    ' Only these six fields are overwritten; Enabled and ScaleToFit keep their
                    ' values.
                    _rawKind = _pageSettings.PaperSize.RawKind
                    _printerName = _printerSettings.PrinterName
                    _paperName = _pageSettings.PaperSize.PaperName
                    _landscape = _pageSettings.Landscape
                    _sourceKind = _pageSettings.PaperSource.RawKind
                    _sourceName = _pageSettings.PaperSource.SourceName
                End If
            Catch ex As Exception
                Dim msg As System.Text.StringBuilder = New System.Text.StringBuilder()
                If Not b Then
                    msg.AppendLine("Could not display page setup dialog. Error: ")
                    msg.AppendLine(ex.GetType.ToString)
                    msg.AppendLine(ex.Message)
                Else
                    msg.AppendLine("Could not store selected settings. Error: ")
                    msg.AppendLine(ex.GetType.ToString)
                    msg.AppendLine(ex.Message)
                End If
                MessageBox.Show(msg.ToString, "Note!")
            End Try
        Finally
            ReleaseDialog()
        End Try
    End Sub

    Public Property PrinterName() As String Implements IPrinterSettingsWrapper.PrinterName
        Get
            Return _printerName
        End Get
        Set(ByVal Value As String)
            _printerName = Value
        End Set
    End Property

    ''' <summary>
    ''' Recorded from the dialog, but InitSettingsByProperties selects the paper by RawKind, not by
    ''' this name.
    ''' </summary>
    Public Property PaperName() As String Implements IPrinterSettingsWrapper.PaperName
        Get
            Return _paperName
        End Get
        Set(ByVal Value As String)
            _paperName = Value
        End Set
    End Property

    Public Property Landscape() As Boolean Implements IPrinterSettingsWrapper.Landscape
        Get
            Return _landscape
        End Get
        Set(ByVal Value As Boolean)
            _landscape = Value
        End Set
    End Property
#End Region
#Region "IDisposable methods"

    ''' <summary>
    ''' Makes repeated Dispose calls release the dialog only once.
    ''' </summary>
    Private disposedValue As Boolean = False        ' To detect redundant calls

    ' IDisposable
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposedValue Then
            If disposing Then
                ReleaseDialog()
            End If
        End If
        Me.disposedValue = True
    End Sub

#Region " IDisposable Support "
    ' Do not change or add Overridable to these methods.
    ' Put cleanup code in Dispose(ByVal disposing As Boolean).
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

#End Region
#Region "Source properties"

    ''' <summary>
    ''' Filled from the selected source on OK; sources are matched back by SourceRawKind, not by
    ''' this name.
    ''' </summary>
    Public Property SourceName() As String Implements IPrinterSettingsWrapper.SourceName
        Get
            Return _sourceName
        End Get
        Set(ByVal value As String)
            _sourceName = value
        End Set
    End Property

    ''' <summary>
    ''' Backed by _sourceKind, which stays -1 until the dialog is accepted or a value is set.
    ''' </summary>
    Public Property SourceRawKind() As Integer Implements IPrinterSettingsWrapper.SourceRawKind
        Get
            Return _sourceKind
        End Get
        Set(ByVal value As Integer)
            _sourceKind = value
        End Set
    End Property
#End Region

    Public Property ScaleToFit() As Boolean Implements IPrinterSettingsWrapper.ScaleToFit
        Get
            Return _scaleToFit
        End Get
        Set(ByVal value As Boolean)
            _scaleToFit = value
        End Set
    End Property
End Class
