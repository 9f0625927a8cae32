' Stands in for Microsoft.Office.Interop.Excel.Workbook, its Sheets collection, its Names and the WorkbookEvents it
' raises. A workbook is a file on disk in the stand-in's XML form: its sheets, their cells (values and formulas) and
' its defined names.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports System.Xml.Linq

Namespace Microsoft.Office.Interop.Excel

    Public Delegate Sub WorkbookEvents_SheetCalculateEventHandler(Sh As Object)
    Public Delegate Sub WorkbookEvents_SheetChangeEventHandler(Sh As Object, Target As Range)

    Partial Public Class Workbook

        Private ReadOnly _application As Application
        Private ReadOnly _sheets As Sheets
        Private ReadOnly _names As Names
        Private _name As String
        Private _fullName As String
        Private _activeSheet As Worksheet

        Friend Sub New(application As Application, name As String, fullName As String)
            _application = application
            _name = name
            _fullName = fullName
            _sheets = New Sheets(Me)
            _names = New Names(Me)
        End Sub

        Public Event SheetCalculate As WorkbookEvents_SheetCalculateEventHandler
        Public Event SheetChange As WorkbookEvents_SheetChangeEventHandler

        Public ReadOnly Property Application As Application
            Get
                Return _application
            End Get
        End Property

        Friend Property IsReadOnly As Boolean

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        ''' <summary>The path of the file, or the name while the workbook was never saved.</summary>
        Public ReadOnly Property FullName As String
            Get
                Return If(_fullName, _name)
            End Get
        End Property

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return _sheets
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return _names
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Object
            Get
                Return _activeSheet
            End Get
        End Property

        Public Sub Activate()
            _application.SetActiveWorkbook(Me)
        End Sub

        ''' <summary>Closes unless a WorkbookBeforeClose handler cancels; saves first only when SaveChanges is True.</summary>
        Public Sub Close(Optional SaveChanges As Object = Nothing)
            If _application.OnWorkbookBeforeClose(Me) Then Return
            If SaveChanges IsNot Nothing AndAlso CBool(SaveChanges) Then Save()
            _application.OnWorkbookClosed(Me)
        End Sub

        ''' <summary>Writes the file; a workbook never saved goes to the current folder under its name.</summary>
        Public Sub Save()
            If _application.OnWorkbookBeforeSave(Me, False) Then Return
            If IsReadOnly Then Throw New COMException(String.Format("'{0}' is read-only.", _name), &H800A03EC)
            WriteTo(If(_fullName, IO.Path.GetFullPath(_name & ".xlsx")))
        End Sub

        Public Sub SaveAs(Filename As Object)
            If _application.OnWorkbookBeforeSave(Me, False) Then Return
            WriteTo(IO.Path.GetFullPath(CStr(Filename)))
            IsReadOnly = False
        End Sub

        Friend Sub SetActiveSheet(sheet As Worksheet)
            If sheet Is _activeSheet Then Return
            _activeSheet = sheet
            _application.OnSheetActivate(sheet)
        End Sub

        Friend Sub OnSheetChange(sheet As Worksheet, target As Range)
            If _application.EnableEvents Then RaiseEvent SheetChange(sheet, target)
        End Sub

        Private Sub WriteTo(fileName As String)
            Dim root As New XElement("Workbook")
            For Each sheet As Worksheet In _sheets
                Dim sheetElement As New XElement("Worksheet", New XAttribute("Name", sheet.Name))
                For Each entry In sheet.CellStore.OrderBy(Function(c) c.Key)
                    Dim cellElement As New XElement("Cell",
                                                    New XAttribute("Row", entry.Value.Row),
                                                    New XAttribute("Column", entry.Value.Column))
                    If entry.Value.Formula IsNot Nothing Then cellElement.Add(New XAttribute("Formula", entry.Value.Formula))
                    If entry.Value.Value IsNot Nothing Then
                        cellElement.Add(New XAttribute("Type", entry.Value.Value.GetType().Name))
                        cellElement.Value = Convert.ToString(entry.Value.Value, CultureInfo.InvariantCulture)
                    End If
                    sheetElement.Add(cellElement)
                Next
                root.Add(sheetElement)
            Next
            For Each n In _names.Items
                root.Add(New XElement("Name", New XAttribute("Name", n.Name),
                                      New XAttribute("Sheet", n.RefersToRange.Worksheet.Name),
                                      New XAttribute("Address", n.RefersToRange.Address)))
            Next
            root.Save(fileName)
            _fullName = fileName
            _name = IO.Path.GetFileName(fileName)
        End Sub

        Friend Sub LoadFrom(fileName As String)
            Dim root As XElement
            Try
                root = XElement.Load(fileName)
            Catch ex As Exception
                Throw New COMException(String.Format("'{0}' is not a workbook.", fileName), &H800A03EC)
            End Try
            For Each sheetElement In root.Elements("Worksheet")
                Dim sheet = _sheets.Append(sheetElement.@Name)
                For Each cellElement In sheetElement.Elements("Cell")
                    Dim cell = sheet.CellAt(CInt(cellElement.@Row), CInt(cellElement.@Column), True)
                    cell.Formula = cellElement.@Formula
                    If cellElement.@Type IsNot Nothing Then
                        cell.Value = Convert.ChangeType(cellElement.Value, Type.GetType("System." & cellElement.@Type), CultureInfo.InvariantCulture)
                    End If
                Next
            Next
            For Each nameElement In root.Elements("Name")
                _names.Add(nameElement.@Name, DirectCast(_sheets(nameElement.@Sheet), Worksheet).Range(nameElement.@Address))
            Next
            If _sheets.Count > 0 Then _activeSheet = DirectCast(_sheets(1), Worksheet)
        End Sub

    End Class

    ''' <summary>The worksheets of a workbook, 1-based, in tab order.</summary>
    Public Class Sheets
        Implements IEnumerable

        Private ReadOnly _workbook As Workbook
        Private ReadOnly _items As New List(Of Worksheet)
        Private _sheetCounter As Integer

        Friend Sub New(workbook As Workbook)
            _workbook = workbook
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _items.Count
            End Get
        End Property

        ''' <summary>By 1-based index or by sheet name (any case).</summary>
        Default Public ReadOnly Property Item(Index As Object) As Object
            Get
                If TypeOf Index Is String Then
                    Dim found = _items.FirstOrDefault(Function(s) String.Equals(s.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If found Is Nothing Then Throw New COMException("Invalid index.", &H8002000B)
                    Return found
                End If
                Dim i As Integer = CInt(Index)
                If i < 1 OrElse i > _items.Count Then Throw New COMException("Invalid index.", &H8002000B)
                Return _items(i - 1)
            End Get
        End Property

        ''' <summary>
        ''' Inserts a new sheet before Before, after After, or else before the active sheet, and activates it.
        ''' </summary>
        Public Function Add(Optional Before As Object = Nothing, Optional After As Object = Nothing) As Object
            Dim index As Integer
            If Before IsNot Nothing Then
                index = _items.IndexOf(DirectCast(Before, Worksheet))
            ElseIf After IsNot Nothing Then
                index = _items.IndexOf(DirectCast(After, Worksheet)) + 1
            ElseIf _workbook.ActiveSheet IsNot Nothing Then
                index = _items.IndexOf(DirectCast(_workbook.ActiveSheet, Worksheet))
            Else
                index = 0
            End If
            Dim sheet = New Worksheet(_workbook, NextSheetName())
            _items.Insert(index, sheet)
            _workbook.SetActiveSheet(sheet)
            Return sheet
        End Function

        Friend Function Append(name As String) As Worksheet
            Dim sheet = New Worksheet(_workbook, name)
            _items.Add(sheet)
            Return sheet
        End Function

        Private Function NextSheetName() As String
            Dim name As String
            Do
                _sheetCounter += 1
                name = "Sheet" & _sheetCounter
            Loop While _items.Any(Function(s) String.Equals(s.Name, name, StringComparison.OrdinalIgnoreCase))
            Return name
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return _items.ToArray().GetEnumerator()
        End Function

    End Class

    ''' <summary>The defined names of a workbook.</summary>
    Partial Public Class Names

        Private ReadOnly _workbook As Workbook
        Private ReadOnly _items As New List(Of Name)

        Friend Sub New(workbook As Workbook)
            _workbook = workbook
        End Sub

        Friend ReadOnly Property Items As List(Of Name)
            Get
                Return _items
            End Get
        End Property

        ''' <summary>By name (any case) or by 1-based index; an unknown name is a COM error.</summary>
        Public Function Item(Optional Index As Object = Nothing) As Name
            If TypeOf Index Is String Then
                Dim found = _items.FirstOrDefault(Function(n) String.Equals(n.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                If found Is Nothing Then Throw New COMException("The name is not valid.", &H800A03EC)
                Return found
            End If
            Dim i As Integer = CInt(Index)
            If i < 1 OrElse i > _items.Count Then Throw New COMException("Invalid index.", &H8002000B)
            Return _items(i - 1)
        End Function

        ''' <summary>A name already defined is pointed at the new range.</summary>
        Friend Sub Add(name As String, refersTo As Range)
            _items.RemoveAll(Function(n) String.Equals(n.Name, name, StringComparison.OrdinalIgnoreCase))
            _items.Add(New Name(name, refersTo))
        End Sub

    End Class

    Public Class Name

        Private ReadOnly _name As String
        Private ReadOnly _refersToRange As Range

        Friend Sub New(name As String, refersToRange As Range)
            _name = name
            _refersToRange = refersToRange
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return _name
            End Get
        End Property

        Public ReadOnly Property RefersToRange As Range
            Get
                Return _refersToRange
            End Get
        End Property

    End Class

End Namespace
