' A WPF view for PrinterOutputEditorPresenter that adds printer lists and print dialogs on top of
' its XAML bindings. The presenter is stored as DataContext. When DataContext changes, the view
' raises PropertyChanged for PrinterNames so that bindings re-read the list with the new
' presenter's printer in it. The page setup handler copies the dialog's results into the
' presenter's section, while ShowPrinterDialog updates only the presenter's printer name.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.PrinterOutputEditorPresenter))> _
Partial Public Class PrinterOutputEditorView
    Inherits UserControl
    Implements IView, INotifyPropertyChanged

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

#Region "Public Properties"

    ''' <summary>
    ''' The list is rebuilt on every read. It adds the presenter's printer when that printer is not
    ''' installed, so a stored choice still appears. For example, installed A and B with PrinterName
    ''' C gives A, B, C.
    ''' </summary>
    Public ReadOnly Property PrinterNames As IEnumerable(Of String)
        Get
            Dim names = Drawing.Printing.PrinterSettings.InstalledPrinters. _
                Cast(Of String)().ToList()
            ' CType of Nothing yields Nothing, so before a presenter is set only the installed
            ' printers are returned.
            Dim editorPresenter As PrinterOutputEditorPresenter = CType(Me.Presenter, PrinterOutputEditorPresenter)
            If editorPresenter IsNot Nothing AndAlso Not names.Contains(editorPresenter.PrinterName) Then
                names.Add(editorPresenter.PrinterName)
            End If
            Return names
        End Get
    End Property

#End Region

#Region "Private Methods"

    ''' <summary>
    ''' This seeds a metric page setup dialog from the section's printer and page settings. It
    ''' writes results back only when the user confirms with OK.
    ''' </summary>
    Private Sub PageSetupButton_Click(sender As Object, e As RoutedEventArgs)
        Dim editorPresenter As PrinterOutputEditorPresenter = DirectCast(Me.Presenter, PrinterOutputEditorPresenter)
        Dim pageSetup As Forms.PageSetupDialog = New Forms.PageSetupDialog
        pageSetup.EnableMetric = True
        'Set up dialog
        Dim printerOutputSection As PrinterOutputSection = editorPresenter. _
            SectionPresenter.Section
        Dim printerSettings As Drawing.Printing.PrinterSettings = printerOutputSection.PrinterSettings
        ' The dialog works on this same PrinterSettings object, which is why the printer name is
        ' later read from printerSettings.
        pageSetup.PrinterSettings = printerSettings
        Dim pageSettings As Drawing.Printing.PageSettings = printerOutputSection.PageSettings
        'Find closest paper size available
        Dim paperSizes = pageSetup.PrinterSettings.PaperSizes.Cast(Of Drawing.Printing.PaperSize)
        Dim currentPaperSize As Drawing.Printing.PaperSize = pageSettings.PaperSize
        ' PaperSize units are hundredths of an inch. A printer size matches when both width and
        ' height differ by less than 5; for example, a stored 850x1100 matches 852x1099, and the
        ' first match is used.
        Dim tolerance As Integer = 5
        Dim closestDimension = paperSizes.Where(Function(ps) Math.Abs(ps.Width - currentPaperSize.Width) < tolerance And _
            Math.Abs(ps.Height - currentPaperSize.Height) < tolerance)
        ' When no size is within tolerance, the stored paper size is kept unchanged.
        If closestDimension.Count > 0 Then
            pageSettings.PaperSize = closestDimension.First
        End If
        pageSetup.PageSettings = pageSettings
        If pageSetup.ShowDialog = Forms.DialogResult.OK Then
            editorPresenter.PrinterName = printerSettings.PrinterName
            printerOutputSection.Margins = pageSetup.PageSettings.Margins
            printerOutputSection.PaperSize = pageSetup.PageSettings.PaperSize
            printerOutputSection.Landscape = pageSetup.PageSettings.Landscape
            printerOutputSection.PaperSource = pageSetup.PageSettings.PaperSource
        End If
    End Sub

    ''' <summary>
    ''' This builds fresh settings that carry only the presenter's printer name. On OK, only the
    ''' chosen printer name is copied back and the other dialog choices are dropped.
    ''' </summary>
    Private Sub ShowPrinterDialog()
        Dim editorPresenter As PrinterOutputEditorPresenter = DirectCast(Me.Presenter, PrinterOutputEditorPresenter)

        Dim printDialog As New Forms.PrintDialog
        Dim printDocuemnt As New Drawing.Printing.PrintDocument
        Dim pageSettings As New Drawing.Printing.PageSettings
        printDocuemnt.DefaultPageSettings = pageSettings
        printDialog.Document = printDocuemnt
        Dim printerSettings As New Drawing.Printing.PrinterSettings
        printerSettings.PrinterName = editorPresenter.PrinterName
        printDialog.PrinterSettings = printerSettings
        If printDialog.ShowDialog = Forms.DialogResult.OK Then
            editorPresenter.PrinterName = printerSettings.PrinterName
        End If

    End Sub

    ''' <summary>
    ''' PrinterNames depends on the presenter, so bindings must be told to re-query it whenever
    ''' DataContext changes.
    ''' </summary>
    Private Sub PrinterOutputEditorView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) _
        Handles Me.DataContextChanged
        RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("PrinterNames"))
    End Sub

#End Region

#Region "INotifyPropertyChanged Implementation"

    ''' <summary>
    ''' This is raised only from the DataContext change handler, and only for PrinterNames.
    ''' </summary>
    Public Event PropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Implements INotifyPropertyChanged.PropertyChanged

#End Region

End Class
