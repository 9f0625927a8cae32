' Writes table items to an XML file, optionally passed through an XSLT stylesheet. ExportItems
' resolves the target file name, checks the target directory, and builds one of two shapes: a flat
' table of column headers and rows, or item elements under a root with a timestamp summary. It
' strips namespace declarations from the fragment and then saves it either directly or through a
' temporary file and a transform. Both builders format values with a copy of the current culture,
' whose decimal separator the section may override.
Imports System.Globalization
Imports System.Linq
Imports System.Runtime.InteropServices
Imports System.Threading
Imports System.Xml.Linq
Imports System.Xml.Xsl
Imports SolbeLia.Library.Xml
Imports SolbeLia.Library.Common
Imports SolbeLia.ObveVik
Imports <xmlns:export="http://www.solbelia.com/Schemas/ObveVik/XmlExport.6.0.0.xsd">

Namespace SolbeLia.ObveVik
  Public Class XmlExport
    Inherits Export

    Friend Sub New(grid As TableViewGridPresenter, section As ExportSection)
      MyBase.New(grid, section)
    End Sub

    ''' <summary>
    ''' DirectCast throws InvalidCastException if the section given to the constructor is not an
    ''' XmlExportSection.
    ''' </summary>
    Public Shadows ReadOnly Property ExportSection() As XmlExportSection
      Get
        Return DirectCast(MyBase.ExportSection, XmlExportSection)
      End Get
    End Property

    Friend Overrides ReadOnly Property DefaultFileExtension As String
      Get
        Return ExportSection.FileExtension
      End Get
    End Property

    Public Overrides ReadOnly Property Filter As String
      Get
        Return "Xml files (*.xml)|*.xml|Html files (*.html)|*.html|All files (*.*)|*.*"
      End Get
    End Property

    ''' <summary>
    ''' Returns the path written, or Nothing when the schema is neither Table nor Items.
    ''' </summary>
    Protected Overrides Function ExportItems(token As CancellationToken, items As IEnumerable(Of TableViewItemPresenter), Optional useFileName As String = "") As String

      MyBase.ExportItems(token, items, "")

      Dim fileName As String = String.Empty
      If String.IsNullOrEmpty(useFileName) Then
        ' items.First() throws on an empty sequence, so at least one item is required when no file
        ' name is supplied; PromptForFileName then replaces this per-item path with RootFullPath.
        fileName = FullPath(DirectCast(items.First(), ItemItemPresenter))
        If ExportSection.PromptForFileName Then
          fileName = RootFullPath
        End If
      Else
        fileName = useFileName
      End If

      EnsurePath(fileName)

      ' check we are actually exporting to a folder.
      Dim path = System.IO.Path.GetDirectoryName(fileName)
      Dim directory = New System.IO.DirectoryInfo(path)
      ' The check runs after EnsurePath, so the folder of the chosen file must exist at this
      ' point.
      If Not directory.Exists Then
        Throw New InvalidOperationException("Target directory does not exist.")
      End If

      Dim document As XDocument = New XDocument()

      ' Take the first item if no structure is specified.
      If items.Count > 0 And ExportSection.NoStructure Then
        ' With NoStructure only the first item is exported.
        items = New TableViewItemPresenter() {items.First()}
      End If

      Dim fragment As XElement = Nothing

      Dim stCovertedVariables() = Columns.ToArray()

      Select Case Me.ExportSection.Schema
        Case XmlExportSection.XmlExportSchema.Table
          fragment = ExportTableSchema(token, items)
        Case XmlExportSection.XmlExportSchema.Items
          fragment = ExportItemSchema(token, items, stCovertedVariables)
        Case Else
          Return Nothing
      End Select

      SolbeLia.Library.Xml.XmlProcessor.RemoveNamespaceDeclarations(fragment)

      document.Add(fragment)

      Dim stylesheetFileName = ExportSection.StylesheetFileName
      If String.IsNullOrEmpty(stylesheetFileName) Then
        document.Save(fileName)
      Else

        'If the style sheet is a relative file name then add path based on the profile path.
        If Not System.IO.Path.IsPathRooted(stylesheetFileName) Then
          ' A relative stylesheet name is resolved against the directory of the application
          ' profile.
          stylesheetFileName = System.IO.Path.GetDirectoryName(Table.Mode.Application.Profile.FullPath) & System.IO.Path.DirectorySeparatorChar & stylesheetFileName
        End If

        Dim styleSheetFileInfo As System.IO.FileInfo = New System.IO.FileInfo(stylesheetFileName)
        If Not styleSheetFileInfo.Exists Then
          Throw New System.IO.FileNotFoundException("Stylesheet file does Not exist.")
        End If

        ' The transform reads from a saved temporary copy, and the Finally block removes that copy
        ' even when loading or transforming fails.
        Dim tempFileName As String = System.IO.Path.GetTempFileName()
        Try

        document.Save(tempFileName)

        Dim xslt As XslCompiledTransform = New XslCompiledTransform()
        xslt.Load(styleSheetFileInfo.FullName)
        xslt.Transform(tempFileName, fileName)
        Finally
          System.IO.File.Delete(tempFileName)
        End Try

      End If

      Return fileName

    End Function

    ''' <summary>
    ''' Header column names and row cells come from the same column array in the same order, so
    ''' cells line up by position. An item lacking column B yields an empty second Cell, and
    ''' byte-array values are written empty.
    ''' </summary>
    Friend Function ExportTableSchema(token As CancellationToken, items As IEnumerable(Of TableViewItemPresenter)) As XElement
      Dim variables() As ExportColumn = Columns.ToArray()

      Dim columnsElement = <export:Columns/>
      For Each column In variables
        columnsElement.Add(<export:Column Name=<%= column.ColumnName %>/>)

      Next

      Dim header = <export:Header><%= columnsElement %></export:Header>

      Dim headerFragment = header

      Dim rows = <export:Rows/>

      Dim rowsFragment = rows

      ' Only the clone is altered, so the thread culture stays unchanged; with separator "." a
      ' value 1,5 under a comma culture is written as 1.5.
      Dim FixedFormatProvider = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
      If Not String.IsNullOrEmpty(ExportSection.DecimalSeparator) Then FixedFormatProvider.NumberFormat.NumberDecimalSeparator = ExportSection.DecimalSeparator

      ' Every item must be an ItemItemPresenter, or the loop's conversion fails.
      For Each asm As ItemItemPresenter In items

        Dim row = <export:Row/>
        Dim rowFragment = row
        For Each variable In variables

          Dim cellValueString As String = String.Empty

          If variable.HasColumn(asm) Then

            Dim cellValue = variable.Getter(asm)

            If TypeOf cellValue IsNot Byte() Then ' Don't try to convert bitmaps.
              cellValueString = String.Format(FixedFormatProvider, "{0}", cellValue)
            End If

          End If

          rowFragment.Add(<export:Cell><%= cellValueString %></export:Cell>)

        Next
        rowsFragment.Add(rowFragment)

      Next

      Dim table = <export:Table><%= headerFragment %><%= rowsFragment %></export:Table>

      Return table

    End Function

    Friend Function ExportItemSchema(token As CancellationToken, items As IEnumerable(Of TableViewItemPresenter), variables As IEnumerable(Of ExportColumn)) As XElement

      Dim itemNodes = <export:Items/>

      Dim itemElements As New List(Of XElement)
      Dim FixedFormatProvider = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
      If Not String.IsNullOrEmpty(ExportSection.DecimalSeparator) Then FixedFormatProvider.NumberFormat.NumberDecimalSeparator = ExportSection.DecimalSeparator
      Dim itemTableSection = ExportSection.FindParent(Of ItemTableSection)

      ' Mass properties are included only when an enclosing ItemTableSection exists and has
      ' ReadMassProperties set.
      Dim includeMP = If(itemTableSection Is Nothing, False, itemTableSection.ReadMassProperties)
      For Each item As ItemItemPresenter In items
        itemElements.AddRange(item.ItemElements(ExportSection.ExportTopLevelOnly, includeMP, ExportSection.NoStructure, variables, ExportSection.IncludePositionNumbers, ExportSection.IncludeEmptyValues, FixedFormatProvider))
      Next
      ' Elements collected from all items are passed through DistinctItemElements, keyed on each
      ' element's Id attribute.
      itemNodes.Add(ItemItemPresenter.DistinctItemElements(itemElements, Function(e) e.@Id))

      Dim document = <export:ObveVikExport>
                       <export:Summary>
                         <export:TimeStamp><%= Date.Now.ToString(CultureInfo.InvariantCulture) %></export:TimeStamp>
                       </export:Summary>
                       <%= itemNodes %>
                     </export:ObveVikExport>

      Return document

    End Function

  End Class

End Namespace
