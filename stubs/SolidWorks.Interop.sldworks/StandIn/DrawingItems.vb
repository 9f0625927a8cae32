' Stands in for the SolidWorks drawing objects behind SolidWorks.Interop.sldworks Sheet, View,
' DrawingComponent, TableAnnotation, Annotation and BomFeature: sheets and views kept in the drawing's file,
' and BOM tables built from an assembly's components, held by the view they go into.
Imports System.IO
Imports System.Xml.Linq

Namespace SolidWorks.Interop.sldworks

    Friend Class SheetItem
        Implements Sheet

        Private ReadOnly _drawing As DrawingDocument
        Private _name As String
        ''' <summary>GetProperties2 layout: paper size, template, scale numerator, scale denominator, first angle, width, height, same as sheet.</summary>
        Private _properties As Double() = {12, 12, 1, 1, 0, 0.2794, 0.2159, 0}
        Friend TemplateName As String = String.Empty
        Friend ReadOnly Views As New List(Of ViewItem)
        Friend ReadOnly SheetView As ViewItem

        Friend Sub New(drawing As DrawingDocument, name As String)
            _drawing = drawing
            _name = name
            SheetView = New ViewItem(drawing, Me, name, True)
        End Sub

        Friend Shared Function FromXml(drawing As DrawingDocument, e As XElement) As SheetItem
            Dim sheet As New SheetItem(drawing, CStr(e.Attribute("name")))
            Dim values = CStr(e.Attribute("properties"))
            If Not String.IsNullOrEmpty(values) Then sheet._properties = values.Split(";"c).Select(Function(v) Double.Parse(v, Globalization.CultureInfo.InvariantCulture)).ToArray()
            sheet.TemplateName = If(CStr(e.Attribute("template")), String.Empty)
            sheet.CustomPropertyView = If(CStr(e.Attribute("customPropertyView")), String.Empty)
            For Each v In e.Elements("View")
                sheet.Views.Add(ViewItem.FromXml(drawing, sheet, v))
            Next
            Return sheet
        End Function

        Friend Function ToXml() As XElement
            Dim e As New XElement("Sheet", New XAttribute("name", _name), New XAttribute("template", TemplateName),
                                  New XAttribute("customPropertyView", CustomPropertyView),
                                  New XAttribute("properties", String.Join(";", _properties.Select(Function(v) v.ToString("R", Globalization.CultureInfo.InvariantCulture)))))
            For Each v In Views
                e.Add(v.ToXml())
            Next
            Return e
        End Function

        Friend Sub Setup(paperSize As Integer, template As Integer, scale1 As Double, scale2 As Double, firstAngle As Boolean, templateName As String, width As Double, height As Double)
            _properties = {paperSize, template, scale1, scale2, If(firstAngle, 1, 0), width, height, _properties(7)}
            Me.TemplateName = If(templateName, String.Empty)
        End Sub

        Friend ReadOnly Property Scale As Double
            Get
                Return If(_properties(3) = 0, 1, _properties(2) / _properties(3))
            End Get
        End Property

        Public Property CustomPropertyView As String = String.Empty Implements ISheet.CustomPropertyView

        Public Function GetName() As String Implements ISheet.GetName
            Return _name
        End Function

        Public Function GetProperties2() As Object Implements ISheet.GetProperties2
            Return _properties.ToArray()
        End Function

        Public Function GetViews() As Object Implements ISheet.GetViews
            If Views.Count = 0 Then Return Nothing
            Return Views.Cast(Of Object).ToArray()
        End Function

        Public ReadOnly Property RevisionTable As RevisionTableAnnotation Implements ISheet.RevisionTable
            Get
                Return Nothing
            End Get
        End Property

        Public Sub SetName(NameIn As String) Implements ISheet.SetName
            _name = NameIn
            SheetView.ViewName = NameIn
            _drawing.MarkDirty()
        End Sub

        Public Function SetScale(Numerator As Double, Denominator As Double, FirstAngle As Boolean, UseSheetScale As Boolean) As Boolean Implements ISheet.SetScale
            If Denominator = 0 Then Return False
            _properties(2) = Numerator
            _properties(3) = Denominator
            _drawing.MarkDirty()
            Return True
        End Function
    End Class

    Friend Class ViewItem
        Implements View

        Private ReadOnly _drawing As DrawingDocument
        Private ReadOnly _sheet As SheetItem
        Private ReadOnly _isSheet As Boolean
        Friend ViewName As String
        Friend ModelPath As String = String.Empty
        Friend ModelConfiguration As String = String.Empty
        Private _scale As Double() = {1, 1}
        Private _visible As Boolean = True
        Private _position As Object = New Double() {0, 0}
        ''' <summary>The tables inserted into this view while the drawing is open, in order; they are not saved.</summary>
        Friend ReadOnly Annotations As New List(Of AnnotationItem)

        Friend ReadOnly Property Drawing As DrawingDocument
            Get
                Return _drawing
            End Get
        End Property

        Friend Sub New(drawing As DrawingDocument, sheet As SheetItem, name As String, isSheet As Boolean)
            _drawing = drawing
            _sheet = sheet
            ViewName = name
            _isSheet = isSheet
        End Sub

        Friend Shared Function FromXml(drawing As DrawingDocument, sheet As SheetItem, e As XElement) As ViewItem
            Dim view As New ViewItem(drawing, sheet, CStr(e.Attribute("name")), False) With {
                .ModelPath = If(CStr(e.Attribute("model")), String.Empty), .ModelConfiguration = If(CStr(e.Attribute("configuration")), String.Empty)}
            view._visible = CStr(e.Attribute("visible")) <> "false"
            view._scale = {If(CType(e.Attribute("scale1"), Double?), 1.0), If(CType(e.Attribute("scale2"), Double?), 1.0)}
            Return view
        End Function

        Friend Function ToXml() As XElement
            Return New XElement("View", New XAttribute("name", ViewName), New XAttribute("model", ModelPath), New XAttribute("configuration", ModelConfiguration),
                                New XAttribute("visible", If(_visible, "true", "false")), New XAttribute("scale1", _scale(0)), New XAttribute("scale2", _scale(1)))
        End Function

        Public Function GetAnnotations() As Object Implements IView.GetAnnotations
            Return Nothing
        End Function

        Public Function GetFirstAnnotation3() As Object Implements IView.GetFirstAnnotation3
            Return Annotations.FirstOrDefault()
        End Function

        ''' <summary>After the sheet's own view come the drawing views of that sheet.</summary>
        Public Function GetNextView() As Object Implements IView.GetNextView
            If _isSheet Then Return _sheet.Views.FirstOrDefault()
            Dim index = _sheet.Views.IndexOf(Me)
            Return If(index >= 0 AndAlso index + 1 < _sheet.Views.Count, _sheet.Views(index + 1), Nothing)
        End Function

        Public Function GetNotes() As Object Implements IView.GetNotes
            Return Nothing
        End Function

        Public Function GetOutline() As Object Implements IView.GetOutline
            Return New Double() {0, 0, 0, 0}
        End Function

        Public Function GetReferencedModelName() As String Implements IView.GetReferencedModelName
            Return ModelPath
        End Function

        Public Function GetVisible() As Boolean Implements IView.GetVisible
            Return _visible
        End Function

        Public Function InsertBomTable2(UseAnchorPoint As Boolean, X As Double, Y As Double, AnchorType As Integer, BomType As Integer, Configuration As String, TableTemplate As String) As BomTableAnnotation Implements IView.InsertBomTable2
            Dim assembly = TryCast(ReferencedDocument, AssemblyDocument)
            If assembly Is Nothing Then Return Nothing
            Dim table = TableAnnotationItem.Bom(assembly, BomType)
            Annotations.Add(New AnnotationItem(Me, table))
            Return table
        End Function

        Public ReadOnly Property Name As String Implements IView.Name
            Get
                Return ViewName
            End Get
        End Property

        Public Property Position As Object Implements IView.Position
            Get
                Return _position
            End Get
            Set(value As Object)
                _position = value
                _drawing.MarkDirty()
            End Set
        End Property

        Public Property ReferencedConfiguration As String Implements IView.ReferencedConfiguration
            Get
                Return ModelConfiguration
            End Get
            Set(value As String)
                ModelConfiguration = If(value, String.Empty)
                _drawing.MarkDirty()
            End Set
        End Property

        Public ReadOnly Property ReferencedDocument As ModelDoc2 Implements IView.ReferencedDocument
            Get
                If String.IsNullOrEmpty(ModelPath) Then Return Nothing
                Return _drawing.App.Load(ModelPath, 0, False, Nothing, False)
            End Get
        End Property

        Public ReadOnly Property RootDrawingComponent As DrawingComponent Implements IView.RootDrawingComponent
            Get
                Dim assembly = TryCast(ReferencedDocument, AssemblyDocument)
                If assembly Is Nothing Then Return Nothing
                Return New DrawingComponentItem(Me, ComponentItem.Root(assembly, ModelConfiguration), True)
            End Get
        End Property

        Public Property ScaleDecimal As Double Implements IView.ScaleDecimal
            Get
                If _isSheet Then Return _sheet.Scale
                Return If(_scale(1) = 0, 1, _scale(0) / _scale(1))
            End Get
            Set(value As Double)
                ScaleRatio = New Double() {value, 1}
            End Set
        End Property

        Public Property ScaleRatio As Object Implements IView.ScaleRatio
            Get
                Return _scale.ToArray()
            End Get
            Set(value As Object)
                Dim values = TryCast(value, Array)
                If values Is Nothing OrElse values.Length < 2 Then Return
                _scale = {CDbl(values.GetValue(0)), CDbl(values.GetValue(1))}
                _drawing.MarkDirty()
            End Set
        End Property

        Public Function SetName2(NewName As String) As Boolean Implements IView.SetName2
            If String.IsNullOrEmpty(NewName) Then Return False
            ViewName = NewName
            _drawing.MarkDirty()
            Return True
        End Function

        Public Sub SetVisible(Visible As Boolean, Dependents As Boolean) Implements IView.SetVisible
            _visible = Visible
            _drawing.MarkDirty()
        End Sub

        Public ReadOnly Property Sheet As Sheet Implements IView.Sheet
            Get
                Return _sheet
            End Get
        End Property
    End Class

    Friend Class DrawingComponentItem
        Implements DrawingComponent

        Private ReadOnly _view As ViewItem
        Private ReadOnly _component As ComponentItem
        Private ReadOnly _isRoot As Boolean

        Friend Sub New(view As ViewItem, component As ComponentItem, isRoot As Boolean)
            _view = view
            _component = component
            _isRoot = isRoot
            Name = component.Name2
        End Sub

        Public ReadOnly Property Component As Component2 Implements IDrawingComponent.Component
            Get
                Return _component
            End Get
        End Property

        Public Function IsRoot() As Boolean Implements IDrawingComponent.IsRoot
            Return _isRoot
        End Function

        Public Property Name As String Implements IDrawingComponent.Name

        Public ReadOnly Property View As View Implements IDrawingComponent.View
            Get
                Return _view
            End Get
        End Property
    End Class

    ''' <summary>The annotation of a table in a view; the next annotation is that of the view's next table.</summary>
    Friend Class AnnotationItem
        Implements Annotation

        Private ReadOnly _view As ViewItem
        Private ReadOnly _table As TableAnnotationItem

        Friend Sub New(view As ViewItem, table As TableAnnotationItem)
            _view = view
            _table = table
        End Sub

        Public Function GetNext3() As Object Implements IAnnotation.GetNext3
            Dim index = _view.Annotations.IndexOf(Me)
            Return If(index + 1 < _view.Annotations.Count, _view.Annotations(index + 1), Nothing)
        End Function

        Public Function Select3(AllowMultiSelect As Boolean, Data As SelectData) As Boolean Implements IAnnotation.Select3
            Return _view.Drawing.Selection.Add(Me, SelectionManagerItem.TypeOf(Me), If(Data Is Nothing, 0, Data.Mark), AllowMultiSelect)
        End Function

        Public Function DeSelect() As Boolean Implements IAnnotation.DeSelect
            Return _view.Drawing.Selection.Remove(Me)
        End Function

        Public Function GetSpecificAnnotation() As Object Implements IAnnotation.GetSpecificAnnotation
            Return _table
        End Function

        ''' <summary>swAnnotationType_e: 14 table annotation.</summary>
        Public Function GetAnnotationType() As Integer Implements IAnnotation.GetType
            Return 14
        End Function

        Public Function IsDangling() As Boolean Implements IAnnotation.IsDangling
            Return False
        End Function

        Public Property Layer As String = String.Empty Implements IAnnotation.Layer

        Public Property Visible As Integer = 1 Implements IAnnotation.Visible
    End Class

    ''' <summary>A table of text cells; a BOM table lists the assembly's components with their quantities.</summary>
    Friend Class TableAnnotationItem
        Implements BomTableAnnotation, RevisionTableAnnotation

        Private ReadOnly _cells As New List(Of String())
        Private ReadOnly _type As Integer

        Friend Sub New(type As Integer, header As String())
            _type = type
            _cells.Add(header)
        End Sub

        ''' <summary>swBomType_e: 1 top level only, 2 parts only, 3 indented.</summary>
        Friend Shared Function Bom(assembly As AssemblyDocument, bomType As Integer) As TableAnnotationItem
            Dim table As New TableAnnotationItem(2, New String() {"ITEM NO.", "PART NUMBER", "QTY."})
            Dim components = If(bomType = 1, assembly.Components, assembly.AllComponents().ToList()).
                Where(Function(c) Not c.ExcludeFromBOM AndAlso c.Suppression <> 0 AndAlso (bomType <> 2 OrElse ModelDocument.TypeFromPath(c.PathName) = 1))
            Dim item = 1
            For Each group In components.GroupBy(Function(c) c.PathName.ToLowerInvariant() & "|" & c.ReferencedConfiguration)
                table._cells.Add(New String() {item.ToString(), Path.GetFileNameWithoutExtension(group.First().PathName), group.Count().ToString()})
                item += 1
            Next
            Return table
        End Function

        Public ReadOnly Property ColumnCount As Integer Implements ITableAnnotation.ColumnCount
            Get
                Return _cells(0).Length
            End Get
        End Property

        Public Function GetColumnType3(Index As Integer, UseTitle As Boolean, ByRef Title As Object, ByRef IsCustomProperty As Object) As Integer Implements ITableAnnotation.GetColumnType3
            Title = If(Index >= 0 AndAlso Index < ColumnCount, _cells(0)(Index), String.Empty)
            IsCustomProperty = False
            Return 0
        End Function

        Public Function GetHeaderStyle() As Integer Implements ITableAnnotation.GetHeaderStyle
            Return 1
        End Function

        Public ReadOnly Property RowCount As Integer Implements ITableAnnotation.RowCount
            Get
                Return _cells.Count
            End Get
        End Property

        Public Property Text(Row As Integer, Column As Integer) As String Implements ITableAnnotation.Text
            Get
                Return _cells(Row)(Column)
            End Get
            Set(value As String)
                _cells(Row)(Column) = value
            End Set
        End Property

        Public ReadOnly Property Text2(Row As Integer, Column As Integer, Evaluated As Boolean) As String Implements ITableAnnotation.Text2
            Get
                Return _cells(Row)(Column)
            End Get
        End Property

        Public ReadOnly Property Type As Integer Implements ITableAnnotation.Type
            Get
                Return _type
            End Get
        End Property
    End Class

    Friend Class BomFeatureItem
        Implements BomFeature

        Private ReadOnly _feature As FeatureItem

        Friend Sub New(feature As FeatureItem)
            _feature = feature
        End Sub

        Public Function GetTableAnnotationCount() As Integer Implements IBomFeature.GetTableAnnotationCount
            Return 0
        End Function

        Public Function GetTableAnnotations() As Object Implements IBomFeature.GetTableAnnotations
            Return Nothing
        End Function

        Public Property Name As String Implements IBomFeature.Name
            Get
                Return _feature.Name
            End Get
            Set(value As String)
                _feature.Name = value
            End Set
        End Property
    End Class

End Namespace
