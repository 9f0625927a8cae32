Imports System.Xml.Linq
Imports DocumentFormat.OpenXml.Packaging
Imports DocumentFormat.OpenXml.Spreadsheet

Namespace SolbeLia.ObveVik

  ''' <summary>
  ''' A list read from one column of a spreadsheet's worksheet: each cell of the column with a value
  ''' gives a row of the list's single column.
  ''' </summary>
  Public Class ExcelColumnListSection
    Inherits DataFileSection

    Public Sub New(parent As DataFolderSection, serializedSection As SerializedProfileSection)
      MyBase.New(parent, serializedSection)
    End Sub

    Friend Sub New(e As XElement)
      MyBase.New(e)
    End Sub

    Public Sub New()
      MyBase.New()
    End Sub

    Public Overrides ReadOnly Property IsBuiltinSection As Boolean
      Get
        Return False
      End Get
    End Property

    Protected Overrides Function CreateElement() As XElement
      Return New XElement(XName.Get("ExcelColumnList", ProfileXmlSchemas.Xmlns), New XAttribute("Id", Guid.NewGuid().ToString()))
    End Function

    ''' <summary>
    ''' The worksheet read; empty reads the first one.
    ''' </summary>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property WorksheetName As String
      Get
        Return [Property]("WorksheetName").Value
      End Get
      Set(value As String)
        [Property]("WorksheetName").Value = value
      End Set
    End Property

    ''' <summary>
    ''' The column's letters, as in "B".
    ''' </summary>
    <IsEditableProperty>
    <PropertyCategory("Behavior")>
    Public Property Column As String
      Get
        Return [Property]("Column").Value
      End Get
      Set(value As String)
        [Property]("Column").Value = value
      End Set
    End Property

    Public Overrides ReadOnly Property SupportsSynchronizationData As Boolean
      Get
        Return True
      End Get
    End Property

    Public Overrides Function GetSynchronizationData(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer) As String
      If FileName Is Nothing Then Return String.Empty
      Return GetFileTimeStamp(FileName.FullName)
    End Function

    ''' <summary>
    ''' Reads the column's cells, top to bottom, into the list's table; the list's one column takes
    ''' the column's letters as its name.
    ''' </summary>
    Public Overrides Sub SynchronizeTable(cancellationToken As Threading.CancellationToken, serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
      If cancellationToken.IsCancellationRequested OrElse FileName Is Nothing OrElse String.IsNullOrEmpty(Column) Then Exit Sub
      If Not FileName.Exists Then Throw New IO.FileNotFoundException(String.Format("File not found: {0}", FileName.FullName))

      Dim table As New System.Data.DataTable()
      Dim columnLetters = Column.Trim().ToUpperInvariant()
      table.Columns.Add(columnLetters)
      Using document = SpreadsheetDocument.Open(FileName.FullName, False)
        Dim workbookPart = document.WorkbookPart
        Dim sheet = workbookPart.Workbook.Sheets.Elements(Of Sheet)().FirstOrDefault(Function(s) String.IsNullOrEmpty(WorksheetName) OrElse String.Equals(s.Name.Value, WorksheetName, StringComparison.OrdinalIgnoreCase))
        If sheet Is Nothing Then Throw New InvalidOperationException(String.Format("Worksheet not found: {0}", WorksheetName))
        Dim sharedStrings = workbookPart.SharedStringTablePart?.SharedStringTable
        For Each cell In CType(workbookPart.GetPartById(sheet.Id), WorksheetPart).Worksheet.Descendants(Of Cell)()
          If cell.CellReference Is Nothing OrElse cell.CellReference.Value.TrimEnd("0123456789".ToCharArray()).ToUpperInvariant() <> columnLetters Then Continue For
          Dim value As String
          If cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.SharedString Then
            value = sharedStrings.ElementAt(Integer.Parse(cell.CellValue.Text)).InnerText
          ElseIf cell.DataType IsNot Nothing AndAlso cell.DataType.Value = CellValues.InlineString Then
            value = cell.InlineString?.InnerText
          Else
            value = cell.CellValue?.Text
          End If
          If Not String.IsNullOrEmpty(value) Then table.Rows.Add(value)
        Next
      End Using

      If WriteTable(table, cancellationToken) Then UpdateSynchronizationData(serviceContainer)
    End Sub

  End Class
End Namespace
