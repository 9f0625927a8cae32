Imports System.Globalization
Imports System.IO
Imports System.Threading

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Writes the rows of the table as delimited text: an optional header line with the column
    ''' names, then one line per row with one field per column.
    ''' </summary>
    Public Class CsvExport
        Inherits Export

        Friend Sub New(grid As TableViewGridPresenter, section As ExportSection)
            MyBase.New(grid, section)
        End Sub

        Public Shadows ReadOnly Property ExportSection() As CsvExportSection
            Get
                Return DirectCast(MyBase.ExportSection, CsvExportSection)
            End Get
        End Property

        Friend Overrides ReadOnly Property DefaultFileExtension As String
            Get
                Return ExportSection.DefaultFileExtension
            End Get
        End Property

        Public Overrides ReadOnly Property Filter As String
            Get
                Return "Csv files (*.csv)|*.csv|Text files (*.txt)|*.txt|All files (*.*)|*.*"
            End Get
        End Property

        Protected Overrides Function ExportItems(token As CancellationToken, items As IEnumerable(Of TableViewItemPresenter), Optional useFileName As String = "") As String
            MyBase.ExportItems(token, items, "")

            Dim fileName As String = useFileName
            If String.IsNullOrEmpty(useFileName) Then
                fileName = FullPath(DirectCast(items.First(), ItemItemPresenter))
                If ExportSection.PromptForFileName Then fileName = RootFullPath
            End If
            EnsurePath(fileName)

            Dim delimiter = If(String.IsNullOrEmpty(ExportSection.Delimiter), ";", ExportSection.Delimiter)
            Dim formatProvider = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
            If Not String.IsNullOrEmpty(ExportSection.DecimalSeparator) Then formatProvider.NumberFormat.NumberDecimalSeparator = ExportSection.DecimalSeparator
            Dim exportColumns = Columns.ToArray()

            Using writer As New StreamWriter(fileName, False, Text.Encoding.UTF8)
                If ExportSection.IncludeHeaders Then
                    writer.WriteLine(String.Join(delimiter, exportColumns.Select(Function(c) Field(c.ColumnName, delimiter))))
                End If
                For Each row As ItemItemPresenter In items
                    If token.IsCancellationRequested Then Exit For
                    Dim fields = exportColumns.Select(
                        Function(c)
                            If Not c.HasColumn(row) Then Return String.Empty
                            Dim value = c.Getter(row)
                            ' Pictures have no text form.
                            If value Is Nothing OrElse TypeOf value Is Byte() Then Return String.Empty
                            Return Field(String.Format(formatProvider, "{0}", value), delimiter)
                        End Function)
                    writer.WriteLine(String.Join(delimiter, fields))
                    If ExportSection.NoStructure Then Exit For
                Next
            End Using

            Return fileName
        End Function

        ''' <summary>
        ''' A value that holds the delimiter, a quote or a line break is quoted, its quotes doubled.
        ''' </summary>
        Private Shared Function Field(value As String, delimiter As String) As String
            If value Is Nothing Then Return String.Empty
            If value.Contains(delimiter) OrElse value.Contains("""") OrElse value.Contains(vbCr) OrElse value.Contains(vbLf) Then
                Return """" & value.Replace("""", """""") & """"
            End If
            Return value
        End Function

    End Class

End Namespace
