' Stands in for Microsoft.Office.Interop.Excel.Application (the Excel application, ProgId "Excel.Application"),
' its Workbooks collection, its built-in dialogs and the AppEvents it raises. It keeps the workbooks the code
' creates or opens from disk, the active workbook and the flags the code sets.
Imports System.IO
Imports System.Runtime.InteropServices

Namespace Microsoft.Office.Interop.Excel

    Public Delegate Sub AppEvents_WorkbookOpenEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_NewWorkbookEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookActivateEventHandler(Wb As Workbook)
    Public Delegate Sub AppEvents_WorkbookBeforeCloseEventHandler(Wb As Workbook, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_WorkbookBeforeSaveEventHandler(Wb As Workbook, SaveAsUI As Boolean, ByRef Cancel As Boolean)
    Public Delegate Sub AppEvents_SheetActivateEventHandler(Sh As Object)

    Partial Public Class Application

        Private ReadOnly _workbooks As Workbooks
        Private ReadOnly _dialogs As New Dialogs()
        Private _activeWorkbook As Workbook

        Public Sub New()
            _workbooks = New Workbooks(Me)
        End Sub

        Public Event WorkbookOpen As AppEvents_WorkbookOpenEventHandler
        Public Event NewWorkbook As AppEvents_NewWorkbookEventHandler
        Public Event WorkbookActivate As AppEvents_WorkbookActivateEventHandler
        Public Event WorkbookBeforeClose As AppEvents_WorkbookBeforeCloseEventHandler
        Public Event WorkbookBeforeSave As AppEvents_WorkbookBeforeSaveEventHandler
        Public Event SheetActivate As AppEvents_SheetActivateEventHandler

        Public Property Visible As Boolean
        Public Property UserControl As Boolean
        ''' <summary>While False, no event is raised.</summary>
        Public Property EnableEvents As Boolean = True

        Public ReadOnly Property Workbooks As Workbooks
            Get
                Return _workbooks
            End Get
        End Property

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return _activeWorkbook
            End Get
        End Property

        ''' <summary>What is selected on the active sheet of the active workbook: a Range or a DropDown.</summary>
        Public ReadOnly Property Selection As Object
            Get
                If _activeWorkbook Is Nothing Then Return Nothing
                Return DirectCast(_activeWorkbook.ActiveSheet, Worksheet).Selection
            End Get
        End Property

        Public ReadOnly Property Dialogs As Dialogs
            Get
                Return _dialogs
            End Get
        End Property

        ''' <summary>Closes every workbook without saving.</summary>
        Public Sub Quit()
            For Each wb In _workbooks.ToArray()
                wb.Close(False)
            Next
        End Sub

        Friend Sub SetActiveWorkbook(wb As Workbook)
            _activeWorkbook = wb
            If wb IsNot Nothing AndAlso EnableEvents Then RaiseEvent WorkbookActivate(wb)
        End Sub

        Friend Sub OnWorkbookOpen(wb As Workbook)
            If EnableEvents Then RaiseEvent WorkbookOpen(wb)
        End Sub

        Friend Sub OnNewWorkbook(wb As Workbook)
            If EnableEvents Then RaiseEvent NewWorkbook(wb)
        End Sub

        Friend Function OnWorkbookBeforeClose(wb As Workbook) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent WorkbookBeforeClose(wb, cancel)
            Return cancel
        End Function

        Friend Function OnWorkbookBeforeSave(wb As Workbook, saveAsUI As Boolean) As Boolean
            Dim cancel As Boolean = False
            If EnableEvents Then RaiseEvent WorkbookBeforeSave(wb, saveAsUI, cancel)
            Return cancel
        End Function

        Friend Sub OnSheetActivate(sheet As Worksheet)
            If EnableEvents AndAlso sheet.Parent Is _activeWorkbook Then RaiseEvent SheetActivate(sheet)
        End Sub

        ''' <summary>The closed workbook leaves the collection; the next one left becomes active.</summary>
        Friend Sub OnWorkbookClosed(wb As Workbook)
            _workbooks.Remove(wb)
            If _activeWorkbook Is wb Then
                SetActiveWorkbook(If(_workbooks.Count > 0, _workbooks(_workbooks.Count), Nothing))
            End If
        End Sub

    End Class

    ''' <summary>The open workbooks, 1-based.</summary>
    Public Class Workbooks
        Implements IEnumerable

        Private ReadOnly _application As Application
        Private ReadOnly _items As New List(Of Workbook)
        Private _bookCounter As Integer

        Friend Sub New(application As Application)
            _application = application
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By 1-based index.</summary>
        Default Public ReadOnly Property Item(Index As Object) As Workbook
            Get
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _items.Count Then Throw New COMException("Subscript out of range", &H8002000B)
                Return _items(i - 1)
            End Get
        End Property

        ''' <summary>A new workbook with one sheet, or an unsaved copy of the template file.</summary>
        Public Function Add(Optional Template As Object = Nothing) As Workbook
            Dim wb As Workbook
            If Template Is Nothing Then
                _bookCounter += 1
                wb = New Workbook(_application, "Book" & _bookCounter, Nothing)
                wb.Worksheets.Add()
            Else
                wb = New Workbook(_application, Path.GetFileNameWithoutExtension(CStr(Template)) & "1", Nothing)
                wb.LoadFrom(CStr(Template))
            End If
            _items.Add(wb)
            _application.OnNewWorkbook(wb)
            _application.SetActiveWorkbook(wb)
            Return wb
        End Function

        ''' <summary>Opens a workbook file written by Save or SaveAs.</summary>
        Public Function Open(Filename As String, Optional [ReadOnly] As Object = Nothing) As Workbook
            Dim fullName = Path.GetFullPath(Filename)
            Dim alreadyOpen = _items.FirstOrDefault(Function(w) String.Equals(w.FullName, fullName, StringComparison.OrdinalIgnoreCase))
            If alreadyOpen IsNot Nothing Then
                alreadyOpen.Activate()
                Return alreadyOpen
            End If
            If Not File.Exists(fullName) Then Throw New COMException(String.Format("'{0}' could not be found.", Filename), &H800A03EC)
            Dim wb As New Workbook(_application, Path.GetFileName(fullName), fullName)
            wb.LoadFrom(fullName)
            wb.IsReadOnly = [ReadOnly] IsNot Nothing AndAlso CBool([ReadOnly])
            _items.Add(wb)
            _application.OnWorkbookOpen(wb)
            _application.SetActiveWorkbook(wb)
            Return wb
        End Function

        Friend Sub Remove(wb As Workbook)
            _items.Remove(wb)
        End Sub

        Friend Function ToArray() As Workbook()
            Return _items.ToArray()
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToArray().GetEnumerator()
        End Function

    End Class

    Public Class Dialogs
        Default Public ReadOnly Property Item(Index As XlBuiltInDialog) As Dialog
            Get
                Return New Dialog()
            End Get
        End Property
    End Class

    ''' <summary>The stand-in shows no dialogs: Show reports that none was confirmed.</summary>
    Public Class Dialog
        Public Function Show() As Boolean
            Return False
        End Function
    End Class

End Namespace
