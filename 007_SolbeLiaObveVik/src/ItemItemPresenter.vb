Imports System.ComponentModel
Imports System.Globalization
Imports System.Threading
Imports System.Windows.Media
Imports System.Xml.Xsl
Imports <xmlns:export="http://www.solbelia.com/Schemas/ObveVik/XmlExport.6.0.0.xsd">

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A row of an item grid: one item of the table, its level in the item tree and the rows of its
    ''' child items.
    ''' </summary>
    Partial Public Class ItemItemPresenter
        Inherits TableViewItemPresenter

        Private ReadOnly _parentItem As ItemItemPresenter
        Private ReadOnly _level As Integer
        Private ReadOnly _item As Item
        Private ReadOnly _outputs As New List(Of Object)

        Public Sub New(parentGrid As TableViewGridPresenter, parentItem As ItemItemPresenter, level As Integer, item As Item, rowBackground As Brush)
            MyBase.New(parentGrid, rowBackground)
            _parentItem = parentItem
            _level = level
            _item = item
        End Sub

        Public ReadOnly Property Item As Item
            Get
                Return _item
            End Get
        End Property

        Public ReadOnly Property ParentItem As ItemItemPresenter
            Get
                Return _parentItem
            End Get
        End Property

        Public ReadOnly Property Level As Integer
            Get
                Return _level
            End Get
        End Property

        Public Overrides ReadOnly Property Id As String
            Get
                Return If(_item Is Nothing, String.Empty, _item.Id)
            End Get
        End Property

        Public ReadOnly Property Variable(variableRef As String) As VariableProxy
            Get
                If _item Is Nothing OrElse Not _item.HasVariable(variableRef) Then Return Nothing
                Return _item.Variable(variableRef)
            End Get
        End Property

        Public ReadOnly Property ReferencedConfiguration As DocumentReference
            Get
                Return If(_item Is Nothing, Nothing, _item.ReferencedConfiguration)
            End Get
        End Property

        ''' <summary>
        ''' Where the item's document will be: the file name generated for it in the batch modes,
        ''' otherwise the document's own path.
        ''' </summary>
        Public Property ProposedFullPath As String
            Get
                If Not String.IsNullOrEmpty(_proposedFullPath) Then Return _proposedFullPath
                If _item Is Nothing OrElse _item.InternalBomRow Is Nothing Then Return Nothing
                Return _item.InternalBomRow.FullPath
            End Get
            Set(value As String)
                _proposedFullPath = value
                OnPropertyChanged(New PropertyChangedEventArgs("ProposedFullPath"))
            End Set
        End Property
        Private _proposedFullPath As String

        ''' <summary>
        ''' The variables of the item whose values are not valid.
        ''' </summary>
        Public ReadOnly Property InvalidVariables As IEnumerable(Of VariableProxy)
            Get
                If _item Is Nothing Then Return Enumerable.Empty(Of VariableProxy)()
                Return _item.Variables.Where(Function(v) v IsNot Nothing AndAlso v.ValidationLevel <> ValidationLevel.Ok).ToList()
            End Get
        End Property

        ''' <summary>
        ''' The position of the row as "1.2.3": the positions of its ancestors and its own.
        ''' </summary>
        Public ReadOnly Property FormattedPosition As String
            Get
                Dim own = If(_item Is Nothing, 0, _item.Position)
                If _parentItem Is Nothing Then Return own.ToString(CultureInfo.InvariantCulture)
                Return _parentItem.FormattedPosition & "." & own.ToString(CultureInfo.InvariantCulture)
            End Get
        End Property

        ''' <summary>
        ''' As FormattedPosition, without the position of the top-level row.
        ''' </summary>
        Public ReadOnly Property EmptyRootLevelFormattedPosition As String
            Get
                If _parentItem Is Nothing Then Return String.Empty
                Dim parentPosition = _parentItem.EmptyRootLevelFormattedPosition
                Dim own = If(_item Is Nothing, 0, _item.Position).ToString(CultureInfo.InvariantCulture)
                Return If(String.IsNullOrEmpty(parentPosition), own, parentPosition & "." & own)
            End Get
        End Property

        Public Function CellBackgroundColor(variableId As String) As Brush
            Return GetCellBackground(variableId)
        End Function

        Protected Overrides Function GetCellBackground(columnId As String) As Brush
            Dim proxy = Variable(columnId)
            If proxy Is Nothing Then Return Nothing
            Select Case proxy.ValidationLevel
                Case ValidationLevel.Error
                    Return Brushes.MistyRose
                Case ValidationLevel.Warning
                    Return Brushes.LightYellow
                Case Else
                    Return Nothing
            End Select
        End Function

        Protected Overrides Sub GetColumnValidation(columnId As String, ByRef level As ValidationLevel, ByRef message As String)
            Dim proxy = Variable(columnId)
            If proxy Is Nothing Then Return
            level = proxy.ValidationLevel
            message = proxy.ValidationMessage
        End Sub

        Public Sub AddChild(child As ItemItemPresenter, before As ItemItemPresenter)
            Dim index = If(before Is Nothing, -1, Children.IndexOf(before))
            If index < 0 Then
                Children.Add(child)
            Else
                Children.Insert(index, child)
            End If
        End Sub

        ''' <summary>
        ''' Reads the cell values of the row again.
        ''' </summary>
        Public Sub UpdateColumnValues(token As CancellationToken)
            If token.IsCancellationRequested Then Return
            UpdateColumnIds()
            OnPropertyChanged(New PropertyChangedEventArgs(String.Empty))
        End Sub

        Public Sub Update()
            UpdateColumnValues(CancellationToken.None)
        End Sub

        ''' <summary>
        ''' The outputs (files) the batch modes make for the row.
        ''' </summary>
        Public ReadOnly Property AllOutputs As IEnumerable(Of Object)
            Get
                Return _outputs
            End Get
        End Property

        Public Sub GenerateOutputPresenters()
            _outputs.Clear()
            OnPropertyChanged(New PropertyChangedEventArgs("AllOutputs"))
        End Sub

        ''' <summary>
        ''' Generates the file name of the item with the mode's file name rules.
        ''' </summary>
        Public Sub GenerateFileNames(force As Boolean)
            If _item Is Nothing Then Return
            If Not force AndAlso Not String.IsNullOrEmpty(_proposedFullPath) Then Return
            Dim result = TableView.Mode.GenerateFileName(_item, True, False, Nothing, Nothing, Nothing, Nothing, Nothing)
            If result Is Nothing OrElse String.IsNullOrEmpty(result.FileName) Then Return
            Dim directory = If(String.IsNullOrEmpty(result.DirectoryName), IO.Path.GetDirectoryName(_item.InternalBomRow.FullPath), result.DirectoryName)
            ProposedFullPath = IO.Path.Combine(directory, result.FileName)
        End Sub

        ''' <summary>
        ''' The preview picture of the item's document, as the bytes of a bitmap; Nothing when the
        ''' document has none.
        ''' </summary>
        Public Function GetPreviewBitmapBytes() As Byte()
            Dim reference = ReferencedConfiguration
            If reference Is Nothing OrElse reference.Document Is Nothing Then Return Nothing
            Return reference.Document.GetPreviewBitmapBytes()
        End Function

#Region "Xml export"

        ''' <summary>
        ''' The export elements of the item and, unless topLevelOnly, of the items below it: one
        ''' Item element per item with one Variable element per exported column. With noStructure the
        ''' elements are flat, otherwise child items are nested in their parent.
        ''' </summary>
        Public Function ItemElements(topLevelOnly As Boolean, includeMassProperties As Boolean, noStructure As Boolean,
                                     columns As IEnumerable(Of ExportColumn), includePositionNumbers As Boolean,
                                     includeEmptyValues As Boolean, formatProvider As IFormatProvider) As IEnumerable(Of XElement)
            Dim result As New List(Of XElement)
            Dim element = <export:Item Id=<%= Id %>/>
            If includePositionNumbers Then element.SetAttributeValue("Position", FormattedPosition)
            If _item IsNot Nothing Then element.SetAttributeValue("Name", _item.DefinitionName)

            For Each column In columns
                If column.HasColumn IsNot Nothing AndAlso Not column.HasColumn(Me) Then Continue For
                Dim value = If(column.Getter Is Nothing, Nothing, column.Getter(Me))
                Dim text = If(value Is Nothing OrElse TypeOf value Is Byte(), String.Empty, String.Format(formatProvider, "{0}", value))
                If String.IsNullOrEmpty(text) AndAlso Not includeEmptyValues Then Continue For
                element.Add(<export:Variable Id=<%= column.VariableId %> Name=<%= column.ColumnName %>><%= text %></export:Variable>)
            Next

            If includeMassProperties AndAlso _item IsNot Nothing AndAlso _item.InternalBomRow IsNot Nothing Then
                Dim massProperties = _item.InternalBomRow.MassProperties
                If massProperties IsNot Nothing Then element.Add(massProperties)
            End If

            result.Add(element)
            If topLevelOnly Then Return result

            For Each child In Children.OfType(Of ItemItemPresenter)()
                Dim childElements = child.ItemElements(False, includeMassProperties, noStructure, columns, includePositionNumbers, includeEmptyValues, formatProvider)
                If noStructure Then
                    result.AddRange(childElements)
                Else
                    element.Add(childElements)
                End If
            Next
            Return result
        End Function

        ''' <summary>
        ''' The elements with the first of each key only, in their order.
        ''' </summary>
        Public Shared Function DistinctItemElements(elements As IEnumerable(Of XElement), key As Func(Of XElement, String)) As IEnumerable(Of XElement)
            Dim seen As New HashSet(Of String)
            Return elements.Where(Function(e) seen.Add(If(key(e), String.Empty))).ToList()
        End Function

        ''' <summary>
        ''' Writes the item tree as an export document to the file, transformed by the stylesheet
        ''' when one is given.
        ''' </summary>
        Public Sub ExportAsXml(fileName As String, stylesheetFileName As String, topLevelOnly As Boolean, includeMassProperties As Boolean,
                               columns As IEnumerable(Of ExportColumn), includeEmptyValues As Boolean, decimalSeparator As String)
            Dim formatProvider = CType(CultureInfo.CurrentCulture.Clone(), CultureInfo)
            If Not String.IsNullOrEmpty(decimalSeparator) Then formatProvider.NumberFormat.NumberDecimalSeparator = decimalSeparator

            Dim document = <export:ObveVikExport>
                               <export:Summary>
                                   <export:TimeStamp><%= Date.Now.ToString(CultureInfo.InvariantCulture) %></export:TimeStamp>
                               </export:Summary>
                               <export:Items><%= ItemElements(topLevelOnly, includeMassProperties, False, columns, True, includeEmptyValues, formatProvider) %></export:Items>
                           </export:ObveVikExport>

            If String.IsNullOrEmpty(stylesheetFileName) Then
                document.Save(fileName)
                Return
            End If

            Dim transform As New XslCompiledTransform()
            transform.Load(stylesheetFileName)
            Using reader = document.CreateReader(), writer = Xml.XmlWriter.Create(fileName, transform.OutputSettings)
                transform.Transform(reader, writer)
            End Using
        End Sub

#End Region

    End Class

End Namespace
