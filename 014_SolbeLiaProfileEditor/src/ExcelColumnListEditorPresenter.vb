Imports System.ComponentModel
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik

''' <summary>
''' List editor for spreadsheet-column lists; the table is read from the workbook before it is shown.
''' </summary>
Public Class ExcelColumnListEditorPresenter
    Inherits ListEditorPresenter(Of ExcelColumnListSection)

    Private _updateTableSubscription As IDisposable

    Friend Sub New(section As ExcelColumnListSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
    End Sub

    ''' <summary>
    ''' The table is read again once the workbook, the worksheet or the column has not changed for a
    ''' second.
    ''' </summary>
    Protected Overrides Sub AttachThrottledEvents()
        _updateTableSubscription?.Dispose()
        _updateTableSubscription = Observable.FromEventPattern(Of PropertyChangedEventArgs)(Me, NameOf(PropertyChanged)).
            Where(Function(e) {NameOf(ExcelColumnListSection.FileName), NameOf(ExcelColumnListSection.WorksheetName), NameOf(ExcelColumnListSection.Column)}.Contains(e.EventArgs.PropertyName)).
            Throttle(TimeSpan.FromSeconds(1)).
            ObserveOnDispatcher().
            Subscribe(Sub() ReadTable())
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _updateTableSubscription?.Dispose()
    End Sub

    ''' <summary>
    ''' A workbook that cannot be read leaves the editor invalid with the error's text.
    ''' </summary>
    Protected Overrides Sub ReadTable()
        Try
            ErrorMessage = String.Empty
            SectionPresenter.Section.SynchronizeTable(Threading.CancellationToken.None, Nothing)
            IsValid = True
        Catch ex As Exception
            ErrorMessage = ex.Message
            IsValid = False
        End Try
        MyBase.ReadTable()
    End Sub

End Class
