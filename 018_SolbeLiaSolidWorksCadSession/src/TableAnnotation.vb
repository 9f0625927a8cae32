' Lists the table annotations of a SolidWorks document and exposes each table's size, layer and
' cell text. TableAnnotationEnumerator walks annotations one MoveNext at a time and filters them
' by table type. For a drawing it flattens all sheets' views into a queue and goes view by view;
' for other documents it follows the model's annotation chain. It keeps the last match's
' annotation and view so the next call continues after it. Each match is wrapped in a
' TableAnnotation, whose row enumerator is also the row object and reads and writes cells at its
' current row index.
Option Explicit On
Option Infer On
Option Strict Off

Imports SolbeLia.ObveVik.Activities.Api
Imports SolidWorks.Interop.swconst
Imports SolidWorksAlias = SolidWorks.Interop.sldworks
Namespace SolbeLia.SolidWorks.CadSession
''' <summary>
''' Yields the tables of one kind, or of every kind for All, found on a drawing's views, or else in
''' a model's annotation list, in order.
''' </summary>
Public Class TableAnnotationEnumerator
    Implements IEnumerator(Of ITableAnnotation)

    Friend Sub New(ByVal document As SolidWorksAlias.ModelDoc2, ByVal tableType As TableAnnotationType)
        _document = document
        _tableType = tableType
        ' All leaves _matchingTableType empty and takes every table. Any other kind not listed
        ' leaves it empty too, and then MoveNext always returns False.
        Select Case _tableType
            Case TableAnnotationType.Bom : _matchingTableType = swTableAnnotationType_e.swTableAnnotation_BillOfMaterials
            Case TableAnnotationType.CutList : _matchingTableType = swTableAnnotationType_e.swTableAnnotation_WeldmentCutList
            Case TableAnnotationType.Generic : _matchingTableType = swTableAnnotationType_e.swTableAnnotation_General
        End Select
    End Sub

    Private _document As SolidWorksAlias.ModelDoc2
    Private _tableType As TableAnnotationType
    Private _matchingTableType As swTableAnnotationType_e?
    Private _views As Queue(Of SolidWorksAlias.View)
    Private _current As TableAnnotation
    ' Where the walk stands, kept apart from _current because the caller may dispose that table.
    Private _currentAnnotation As SolidWorksAlias.Annotation
    Private _currentView As SolidWorksAlias.View

    ''' <summary>
    ''' The first call, or the first after Reset, starts from the beginning; later calls resume
    ''' after the stored annotation.
    ''' </summary>
    Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
        If Not _matchingTableType.HasValue AndAlso _tableType <> TableAnnotationType.All Then Return False
        Dim annotation As SolidWorksAlias.Annotation = Nothing
        Dim view As SolidWorksAlias.View = Nothing
        If _current Is Nothing Then
            If CType(_document, SolidWorksAlias.IModelDoc2).GetType = swDocumentTypes_e.swDocDRAWING Then
                Dim views = CType(CType(_document, SolidWorksAlias.DrawingDoc).GetViews, Object())
                ' GetViews returns one inner array per sheet; flattening keeps sheet order and the
                ' order of views within each sheet.
                Dim temp = views.Select(Function(o) CType(o, IEnumerable(Of Object))).SelectMany(Function(arr) arr.Cast(Of SolidWorksAlias.View)())
                _views = New Queue(Of SolidWorksAlias.View)(temp)
                view = _views.Dequeue
                If view IsNot Nothing Then
                    annotation = view.GetFirstAnnotation3()
                End If
            Else
                ' Other document types use the model's single annotation chain and leave view as
                ' Nothing, so the view-advance loop below never moves on for them.
                annotation = CType(_document, SolidWorksAlias.IModelDoc2).GetFirstAnnotation2
            End If
        Else
            annotation = _currentAnnotation
            view = _currentView
            annotation = annotation.GetNext3
        End If
        While True
            If annotation Is Nothing Then
                ' When a view's chain ends, the following views are tried until one yields an
                ' annotation or the queue is empty; for views A with no annotations and B with one
                ' table, B's table is found.
                Do
                    If view Is Nothing OrElse _views.Count = 0 Then Exit Do
                    view = _views.Dequeue()
                    annotation = view.GetFirstAnnotation3()
                Loop Until annotation IsNot Nothing
            End If
            If annotation Is Nothing Then Exit While
            If CType(annotation, SolidWorksAlias.IAnnotation).GetType = swAnnotationType_e.swTableAnnotation Then
                ' For All the type comparison is short-circuited; otherwise the native type
                ' integer is compared with the expected kind.
                Dim tableType As Integer = CType(CType(annotation, SolidWorksAlias.IAnnotation).GetSpecificAnnotation, SolidWorksAlias.TableAnnotation).Type
                ' Each match is wrapped with its view, and the walk resumes from the match on the
                ' next call.
                If _tableType = TableAnnotationType.All OrElse tableType = _matchingTableType Then
                    _current = New TableAnnotation(annotation, view)
                    _currentAnnotation = annotation
                    _currentView = view
                    Return True
                End If
            End If
            annotation = annotation.GetNext3
        End While
        Return False
    End Function

    ''' <summary>
    ''' Disposes and clears the current wrapper, so the next MoveNext starts the walk over; the
    ''' document is kept.
    ''' </summary>
    Public Sub Reset() Implements IEnumerator.Reset
        If _current IsNot Nothing Then
            Dim instance As TableAnnotation = _current
            _current = Nothing
            instance.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Nothing before the first successful MoveNext and after Reset.
    ''' </summary>
    Public ReadOnly Property Current() As ITableAnnotation Implements IEnumerator(Of ITableAnnotation).Current
        Get
            Return _current
        End Get
    End Property

    Private ReadOnly Property System_Collections_IEnumerator_Current() As Object Implements IEnumerator.Current
        Get
            Return Me.Current()
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' Drops only the document reference; a current table wrapper is not disposed here.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _document = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

End Class

''' <summary>
''' Wraps one native table annotation and the view it was found on, which is Nothing outside
''' drawings; row and column counts are read from the native table on each access.
''' </summary>
<CLSCompliant(False)>
Public Class TableAnnotation
    Implements ITableAnnotation
    Friend Sub New(ByVal annotation As SolidWorksAlias.Annotation, ByVal view As SolidWorksAlias.View)
        _annotation = annotation
        _view = view
    End Sub

    Friend ReadOnly Property View() As SolidWorksAlias.View
        Get
            View = _view
        End Get
    End Property

    Friend ReadOnly Property Annotation() As SolidWorksAlias.Annotation
        Get
            Annotation = _annotation
        End Get
    End Property

    ''' <summary>
    ''' Fetched from the annotation on each access rather than cached.
    ''' </summary>
    Public ReadOnly Property NativeTable As SolidWorksAlias.TableAnnotation
        Get
            NativeTable = CType(_annotation, SolidWorksAlias.IAnnotation).GetSpecificAnnotation()
        End Get
    End Property

    Private _view As SolidWorksAlias.View
    Private _annotation As SolidWorksAlias.Annotation

    Public ReadOnly Property LayerName As String Implements ITableAnnotation.LayerName
        Get
            LayerName = _annotation.Layer
        End Get
    End Property

#Region "IDisposable Support"
    Private disposedValue As Boolean

    ''' <summary>
    ''' Clears both native references; after this, NativeTable, Columns, Rows and LayerName have no
    ''' annotation to read.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not disposedValue Then
            If disposing Then
                _annotation = Nothing
                _view = Nothing
            End If
        End If
        disposedValue = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region

    Public ReadOnly Property Columns() As Integer Implements ITableAnnotation.Columns
        Get
            Columns = NativeTable.ColumnCount
        End Get
    End Property

    ''' <summary>
    ''' Serves as both enumerator and row: Current returns the enumerator itself, so a row taken
    ''' from Current changes as the enumerator advances.
    ''' </summary>
    Private Class TableRowEnumerator
        Implements IEnumerator(Of ITableRow)
        Implements ITableRow

        Friend Sub New(ByVal table As TableAnnotation)
            _table = table
        End Sub

        Private _table As TableAnnotation
        ''' <summary>
        ''' -1 means before the first row; MoveNext must be called before Value is used.
        ''' </summary>
        Private _rowIndex As Integer = -1

        Public Function MoveNext() As Boolean Implements IEnumerator.MoveNext
            _rowIndex += 1
            ' RowCount is read on each step, so rows added or removed during enumeration change
            ' where it stops; with 3 rows MoveNext returns True for indexes 0, 1 and 2 and False
            ' at 3.
            If (_rowIndex >= _table.NativeTable.RowCount()) Then
                Return False
            Else
                Return True
            End If
        End Function

        Public Sub Reset() Implements IEnumerator.Reset
            _rowIndex = -1
        End Sub

        Public ReadOnly Property Current() As ITableRow Implements IEnumerator(Of ITableRow).Current
            Get
                Return Me
            End Get
        End Property

        Private ReadOnly Property SystemCollectionsIEnumeratorCurrent() As Object Implements IEnumerator.Current
            Get
                Return Me.Current
            End Get
        End Property

#Region "IDisposable Support"
        Private disposedValue As Boolean

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If Not disposedValue Then
            End If
            disposedValue = True
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub
#End Region

        ''' <summary>
        ''' Reads or writes the native cell at the current row index and the given column, passing
        ''' columnIndex on unchanged.
        ''' </summary>
        Public Property Value(ByVal columnIndex As Integer) As String Implements ITableRow.Value
            Get
                Value = _table.NativeTable.Text(_rowIndex, columnIndex)
            End Get
            Set(ByVal value As String)
                _table.NativeTable.Text(_rowIndex, columnIndex) = value
            End Set
        End Property
    End Class

    ''' <summary>
    ''' Each call creates a new enumerator positioned before the first row.
    ''' </summary>
    Public Function CreateRowEnumerator() As IEnumerator(Of ITableRow) Implements ITableAnnotation.CreateRowEnumerator
        Dim enumerator As New TableRowEnumerator(Me)
        Return enumerator

    End Function

    Public ReadOnly Property Rows() As Integer Implements ITableAnnotation.Rows
        Get
            Rows = NativeTable.RowCount
        End Get
    End Property

End Class
End Namespace
