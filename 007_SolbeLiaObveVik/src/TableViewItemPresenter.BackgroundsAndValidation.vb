' Supplies the values a table view binds to for one row: a child row list reordered by row index,
' cell background brushes for columns 31 to 49, and a validation level and message for columns 0
' to 11. Each background and validation getter first reads a per-column cache. When that cache is
' empty, it calls RequestUpdateCellBackground or RequestUpdateValidation with a callback, and that
' callback writes the cache and raises property-changed notifications so bindings can pick up the
' new value. Validation also keeps the returned DispatcherOperation as a pending marker, so a
' column has at most one outstanding request from its getter, and it reports ValidationLevel.None
' until a level is cached.
Imports SolbeLia.Library
Imports System.Collections.ObjectModel
Imports System.ComponentModel
Imports System.Reactive.Subjects
Imports System.Reactive.Linq
Imports System.Reactive.Disposables
Imports System.Reactive
Imports System.Windows

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class TableViewItemPresenter
    Inherits PresenterBase

#Region "Model-Backed Properties"
#End Region

#Region "Display-Only Properties"
    '' Contains a list of rows used to display in a table view
    Private _children As ObservableCollection(Of TableViewItemPresenter)

    ''' <summary>
    ''' Rebuilds the child list sorted by RowIndex and assigns it to the _children field, replacing
    ''' the old instance rather than reordering it in place. Anything still holding the previous
    ''' collection keeps the old order, and this method raises no change notification itself.
    ''' </summary>
    Friend Sub ReorderChildren()
        ' OrderBy is a stable sort, so rows with equal RowIndex keep their current relative order.
        ' With the base RowIndex every row reports 1, so for rows that do not override it the
        ' result keeps the order Children already had, e.g. rows A, B, C all at 1 stay A, B, C.
        _children = New ObservableCollection(Of TableViewItemPresenter)(Children.OrderBy(Function(row) row.RowIndex))
    End Sub

    '' Gets the index of the row
    Protected Overridable ReadOnly Property RowIndex As Integer
        Get
            ' The base value is a constant, so sorting only has an effect when derived presenters
            ' override this with distinct indices; rows left at 1 tie with each other.
            Return 1
        End Get
    End Property
#End Region

#Region "Backgrounds"

    ''' <summary>
    ''' Cache slot 31 of _cellBackgrounds backs this column; Nothing in the slot means no brush has
    ''' been delivered yet, and any other value is served from the cache without a new request.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor31 As Media.Brush
        Get
            ' Only an empty slot triggers a request; once the callback has stored a brush,
            ' including Transparent, later reads return straight from the cache.
            If _cellBackgrounds(31) Is Nothing Then
                ' The lambda captures this instance, so when RequestUpdateCellBackground invokes
                ' it, the write lands in this row's shared _cellBackgrounds array and the
                ' notification comes from this presenter.
                RequestUpdateCellBackground(31, Sub(o As Media.Brush)
                                                    ' IsNot compares references, not colours: two
                                                    ' distinct SolidColorBrush instances of the same
                                                    ' colour count as a change and raise the
                                                    ' notification, while the same instance delivered
                                                    ' twice raises nothing.
                                                    If _cellBackgrounds(31) IsNot o Then
                                                        ' The slot is written before the notification so
                                                        ' that a binding reading CellBackgroundColor31 in
                                                        ' response already finds the new brush in the cache.
                                                        _cellBackgrounds(31) = o
                                                        ' The notified name must match this property's name
                                                        ' exactly, or the view bound to
                                                        ' CellBackgroundColor31 never refreshes after the
                                                        ' callback fires.
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor31"))
                                                    End If
                                                End Sub)
            End If
            ' Is checks for the shared Brushes.Transparent instance only; a separately created
            ' brush with a transparent colour does not match here and is returned as is.
            If _cellBackgrounds(31) Is Media.Brushes.Transparent Then
                ' Transparent acts as a cached "no background" answer: it is non-Nothing, so it
                ' stops further requests, yet the binding receives Nothing.
                Return Nothing
            Else
                ' On a first read this can still return Nothing, because the slot stays empty
                ' unless the callback has already run during the request call.
                Return _cellBackgrounds(31)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Same cache-or-request pattern as column 31, keyed on slot 32. The slot number in all five
    ''' places and the name passed to OnPropertyChanged must change together when this block is
    ''' copied.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor32 As Media.Brush
        Get
            ' Each property touches only its own slot, so a request made here fills slot 32 and
            ' leaves neighbouring columns untouched.
            If _cellBackgrounds(32) Is Nothing Then
                RequestUpdateCellBackground(32, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(32) IsNot o Then
                                                        _cellBackgrounds(32) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor32"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(32) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(32)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 33, cached in slot 33. No pending marker is kept for backgrounds, so
    ''' each read while the slot is still Nothing issues another RequestUpdateCellBackground call.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor33 As Media.Brush
        Get
            If _cellBackgrounds(33) Is Nothing Then
                RequestUpdateCellBackground(33, Sub(o As Media.Brush)
                                                    ' If the callback delivers Nothing while the slot is
                                                    ' Nothing, the references are equal and nothing is
                                                    ' stored, so the next read requests again.
                                                    If _cellBackgrounds(33) IsNot o Then
                                                        _cellBackgrounds(33) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor33"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(33) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(33)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 34, slot 34. The property has no setter, so the callback passed below
    ''' is the only path in this file that changes its value.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor34 As Media.Brush
        Get
            If _cellBackgrounds(34) Is Nothing Then
                ' The callback may be invoked more than once with differing brushes; each distinct
                ' instance replaces the cached one and raises CellBackgroundColor34 again.
                RequestUpdateCellBackground(34, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(34) IsNot o Then
                                                        _cellBackgrounds(34) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor34"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(34) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(34)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 35, slot 35. After a change notification, a re-read finds the slot
    ''' filled and returns it without issuing a new request.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor35 As Media.Brush
        Get
            If _cellBackgrounds(35) Is Nothing Then
                RequestUpdateCellBackground(35, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(35) IsNot o Then
                                                        _cellBackgrounds(35) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor35"))
                                                    End If
                                                End Sub)
            End If
            ' Example: when the callback stores Brushes.Transparent, the slot becomes non-Nothing,
            ' this check matches, and the getter yields Nothing.
            If _cellBackgrounds(35) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(35)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 36, slot 36. If the callback replaces a coloured brush with
    ''' Brushes.Transparent, the notification fires and the getter then returns Nothing, clearing
    ''' the cell's background in the view.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor36 As Media.Brush
        Get
            If _cellBackgrounds(36) Is Nothing Then
                RequestUpdateCellBackground(36, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(36) IsNot o Then
                                                        _cellBackgrounds(36) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor36"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(36) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(36)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 37, slot 37. Because the name passed to OnPropertyChanged is a string
    ''' literal, renaming this property without editing the literal silently stops refreshes.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor37 As Media.Brush
        Get
            If _cellBackgrounds(37) Is Nothing Then
                RequestUpdateCellBackground(37, Sub(o As Media.Brush)
                                                    ' The reference check avoids redundant notifications
                                                    ' when the identical brush object is delivered
                                                    ' again, which keeps repeated callbacks cheap for
                                                    ' the view.
                                                    If _cellBackgrounds(37) IsNot o Then
                                                        _cellBackgrounds(37) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor37"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(37) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(37)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 38, slot 38. A slot that once held a brush is not reset by anything in
    ''' this file, so it keeps serving the cached brush until the callback delivers a different one.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor38 As Media.Brush
        Get
            If _cellBackgrounds(38) Is Nothing Then
                RequestUpdateCellBackground(38, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(38) IsNot o Then
                                                        _cellBackgrounds(38) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor38"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(38) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(38)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 39, slot 39, following the same empty-slot request and
    ''' Transparent-to-Nothing rules as the other columns.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor39 As Media.Brush
        Get
            If _cellBackgrounds(39) Is Nothing Then
                RequestUpdateCellBackground(39, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(39) IsNot o Then
                                                        _cellBackgrounds(39) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor39"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(39) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(39)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 40, slot 40. The _cellBackgrounds array must have at least 50 entries
    ''' because slot 49 is read below; a shorter array throws IndexOutOfRangeException on the first
    ''' read of the missing slot.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor40 As Media.Brush
        Get
            If _cellBackgrounds(40) Is Nothing Then
                RequestUpdateCellBackground(40, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(40) IsNot o Then
                                                        _cellBackgrounds(40) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor40"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(40) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(40)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 41, slot 41. The getter never blocks waiting for a brush; it returns
    ''' whatever the slot holds at the moment of the read.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor41 As Media.Brush
        Get
            If _cellBackgrounds(41) Is Nothing Then
                RequestUpdateCellBackground(41, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(41) IsNot o Then
                                                        _cellBackgrounds(41) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor41"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(41) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(41)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 42, slot 42. The index passed to RequestUpdateCellBackground and the
    ''' slot written by the callback are the same literal, so the request and the cache stay paired.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor42 As Media.Brush
        Get
            If _cellBackgrounds(42) Is Nothing Then
                RequestUpdateCellBackground(42, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(42) IsNot o Then
                                                        _cellBackgrounds(42) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor42"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(42) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(42)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 43, slot 43. A brush other than the shared Transparent instance,
    ''' including any custom brush, is passed through to the binding unchanged.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor43 As Media.Brush
        Get
            If _cellBackgrounds(43) Is Nothing Then
                RequestUpdateCellBackground(43, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(43) IsNot o Then
                                                        _cellBackgrounds(43) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor43"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(43) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(43)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 44, slot 44, using the same pattern; only the callback writes the
    ''' slot, and only after an actual reference change.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor44 As Media.Brush
        Get
            If _cellBackgrounds(44) Is Nothing Then
                RequestUpdateCellBackground(44, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(44) IsNot o Then
                                                        _cellBackgrounds(44) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor44"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(44) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(44)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 45, slot 45. Reading this property may start a request as a side
    ''' effect, so even a view that reads it only once can trigger the request.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor45 As Media.Brush
        Get
            If _cellBackgrounds(45) Is Nothing Then
                RequestUpdateCellBackground(45, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(45) IsNot o Then
                                                        _cellBackgrounds(45) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor45"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(45) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(45)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 46, slot 46. Nothing in the slot means unresolved, while Transparent
    ''' means resolved with no brush; both reach the binding as Nothing.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor46 As Media.Brush
        Get
            If _cellBackgrounds(46) Is Nothing Then
                RequestUpdateCellBackground(46, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(46) IsNot o Then
                                                        _cellBackgrounds(46) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor46"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(46) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(46)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 47, slot 47; the notification name CellBackgroundColor47 must stay in
    ''' step with the property name.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor47 As Media.Brush
        Get
            If _cellBackgrounds(47) Is Nothing Then
                RequestUpdateCellBackground(47, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(47) IsNot o Then
                                                        _cellBackgrounds(47) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor47"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(47) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(47)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 48, slot 48, cached per row, so each row presenter requests its own
    ''' brush for this column.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor48 As Media.Brush
        Get
            If _cellBackgrounds(48) Is Nothing Then
                RequestUpdateCellBackground(48, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(48) IsNot o Then
                                                        _cellBackgrounds(48) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor48"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(48) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(48)
            End If
        End Get
    End Property

    ''' <summary>
    ''' Background for column 49, the highest slot read in this file, which sets the minimum
    ''' required length of _cellBackgrounds at 50.
    ''' </summary>
    Public ReadOnly Property CellBackgroundColor49 As Media.Brush
        Get
            If _cellBackgrounds(49) Is Nothing Then
                RequestUpdateCellBackground(49, Sub(o As Media.Brush)
                                                    If _cellBackgrounds(49) IsNot o Then
                                                        _cellBackgrounds(49) = o
                                                        OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor49"))
                                                    End If
                                                End Sub)
            End If
            If _cellBackgrounds(49) Is Media.Brushes.Transparent Then
                Return Nothing
            Else
                Return _cellBackgrounds(49)
            End If
        End Get
    End Property

#End Region

#Region "Validation"
    ''' <summary>
    ''' Cached validation level per column; an empty Nullable means no result has been delivered yet
    ''' and tells the getter to request one. Columns 0 to 11 are read, so the array needs at least
    ''' 12 entries.
    ''' </summary>
    Private ReadOnly _columnValidationLevels As ValidationLevel?()
    ''' <summary>
    ''' Pending marker per column: non-Nothing while a validation request started by the getter
    ''' awaits its callback, which prevents a second request for the same column.
    ''' </summary>
    Private ReadOnly _columnValidationTask As System.Windows.Threading.DispatcherOperation()
    ''' <summary>
    ''' Cached validation message per column, written only by the callback when the delivered text
    ''' differs from the stored one.
    ''' </summary>
    Private ReadOnly _columnValidationMessages As String()

    ''' <summary>
    ''' Validation level for column 0, with three states. While a request is pending it reports
    ''' None. When no level is cached, it starts a request and reports None. Once a level is cached,
    ''' it returns that level.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel0 As ValidationLevel
        Get
            ' The pending check comes first, so repeated reads during an outstanding request
            ' return None without calling RequestUpdateValidation again.
            If _columnValidationTask(0) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(0).HasValue Then
                ' The returned DispatcherOperation is kept as the pending marker; the callback
                ' later clears it, so the marker exists only between the request and its
                ' completion.
                _columnValidationTask(0) = RequestUpdateValidation(0, Sub(level As ValidationLevel, message As String)
                                                                          ' Clearing the marker first means that once this
                                                                          ' callback has run, a later read will not report
                                                                          ' None because of a stale pending state.
                                                                          _columnValidationTask(0) = Nothing
                                                                          ' Nullable.Equals treats an empty cache as unequal
                                                                          ' to any level, so the first delivered result is
                                                                          ' always stored and announced, even when that level
                                                                          ' is None.
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(0), level) Then
                                                                              _columnValidationLevels(0) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel0"))
                                                                              ' IsColValid0 is notified alongside the level so
                                                                              ' that anything bound to it is told to re-read
                                                                              ' whenever the level for column 0 changes.
                                                                              OnPropertyChanged("IsColValid0")
                                                                          End If
                                                                          ' The message is compared and announced
                                                                          ' independently of the level, so a new message with
                                                                          ' an unchanged level raises only
                                                                          ' ColumnValidationMessage0.
                                                                          If _columnValidationMessages(0) <> message Then
                                                                              _columnValidationMessages(0) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage0"))
                                                                          End If
                                                                      End Sub)
                ' The caller sees None until the callback stores a level; the notifications raised
                ' by the callback are what let a binding pick up the real level.
                Return ValidationLevel.None
            Else
                ' Once cached, the level is served without a new request; nothing in this getter
                ' clears the cache, so it stays until changed elsewhere.
                Return _columnValidationLevels(0).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 1, using slot 1 of all three arrays. Worked trace: first read
    ''' with nothing cached starts a request and returns None. A second read before the callback
    ''' sees the marker and returns None. After the callback stores level L, reads return L.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel1 As ValidationLevel
        Get
            If _columnValidationTask(1) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(1).HasValue Then
                ' The column index passed to RequestUpdateValidation must match the slot the
                ' callback writes, or results would land on the wrong column.
                _columnValidationTask(1) = RequestUpdateValidation(1, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(1) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(1), level) Then
                                                                              _columnValidationLevels(1) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel1"))
                                                                              ' Notifies IsColValid1 together with
                                                                              ' ColumnValidationLevel1 so both bindings update in
                                                                              ' the same callback.
                                                                              OnPropertyChanged("IsColValid1")
                                                                          End If
                                                                          If _columnValidationMessages(1) <> message Then
                                                                              _columnValidationMessages(1) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage1"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(1).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 2, in slot 2. A repeated callback delivering the same level and
    ''' message raises no notifications at all.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel2 As ValidationLevel
        Get
            If _columnValidationTask(2) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(2).HasValue Then
                _columnValidationTask(2) = RequestUpdateValidation(2, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(2) = Nothing
                                                                          ' If the callback delivers the level already cached,
                                                                          ' no level or IsColValid2 notification is raised,
                                                                          ' but the message is still checked separately below.
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(2), level) Then
                                                                              _columnValidationLevels(2) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel2"))
                                                                              OnPropertyChanged("IsColValid2")
                                                                          End If
                                                                          If _columnValidationMessages(2) <> message Then
                                                                              _columnValidationMessages(2) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage2"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(2).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 3, in slot 3. The getter never waits for the DispatcherOperation
    ''' to complete; it returns immediately with either the cached value or None.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel3 As ValidationLevel
        Get
            If _columnValidationTask(3) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(3).HasValue Then
                _columnValidationTask(3) = RequestUpdateValidation(3, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(3) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(3), level) Then
                                                                              _columnValidationLevels(3) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel3"))
                                                                              OnPropertyChanged("IsColValid3")
                                                                          End If
                                                                          ' The message is stored before its notification, so
                                                                          ' a binding reading ColumnValidationMessage3 in
                                                                          ' response sees the new text.
                                                                          If _columnValidationMessages(3) <> message Then
                                                                              _columnValidationMessages(3) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage3"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(3).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 4, in slot 4, following the same pending, request and cached
    ''' branches as column 0.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel4 As ValidationLevel
        Get
            If _columnValidationTask(4) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(4).HasValue Then
                ' The lambda captures this instance, so its writes go to this row's arrays and its
                ' notifications come from this presenter.
                _columnValidationTask(4) = RequestUpdateValidation(4, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(4) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(4), level) Then
                                                                              _columnValidationLevels(4) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel4"))
                                                                              OnPropertyChanged("IsColValid4")
                                                                          End If
                                                                          If _columnValidationMessages(4) <> message Then
                                                                              _columnValidationMessages(4) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage4"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(4).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 5, in slot 5. The level and message notifications use different
    ''' overloads of OnPropertyChanged, one given event args and one given a name string.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel5 As ValidationLevel
        Get
            If _columnValidationTask(5) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(5).HasValue Then
                ' While this operation is pending, slot 5 of _columnValidationTask is non-Nothing,
                ' and reads of this property short-circuit to None.
                _columnValidationTask(5) = RequestUpdateValidation(5, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(5) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(5), level) Then
                                                                              _columnValidationLevels(5) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel5"))
                                                                              OnPropertyChanged("IsColValid5")
                                                                          End If
                                                                          If _columnValidationMessages(5) <> message Then
                                                                              _columnValidationMessages(5) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage5"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(5).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 6, in slot 6. The notified names ColumnValidationLevel6,
    ''' IsColValid6 and ColumnValidationMessage6 must all stay in step with the index.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel6 As ValidationLevel
        Get
            If _columnValidationTask(6) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(6).HasValue Then
                _columnValidationTask(6) = RequestUpdateValidation(6, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(6) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(6), level) Then
                                                                              _columnValidationLevels(6) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel6"))
                                                                              OnPropertyChanged("IsColValid6")
                                                                          End If
                                                                          If _columnValidationMessages(6) <> message Then
                                                                              _columnValidationMessages(6) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage6"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(6).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 7, in slot 7. A cached level of None is indistinguishable to the
    ''' caller from the pending and not-yet-requested states, because all three return None.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel7 As ValidationLevel
        Get
            If _columnValidationTask(7) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(7).HasValue Then
                _columnValidationTask(7) = RequestUpdateValidation(7, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(7) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(7), level) Then
                                                                              _columnValidationLevels(7) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel7"))
                                                                              OnPropertyChanged("IsColValid7")
                                                                          End If
                                                                          If _columnValidationMessages(7) <> message Then
                                                                              _columnValidationMessages(7) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage7"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(7).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 8, in slot 8. Reading the property is what starts validation for
    ''' this column, so an unread column is never requested by this file.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel8 As ValidationLevel
        Get
            If _columnValidationTask(8) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(8).HasValue Then
                _columnValidationTask(8) = RequestUpdateValidation(8, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(8) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(8), level) Then
                                                                              _columnValidationLevels(8) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel8"))
                                                                              OnPropertyChanged("IsColValid8")
                                                                          End If
                                                                          If _columnValidationMessages(8) <> message Then
                                                                              _columnValidationMessages(8) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage8"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(8).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 9, in slot 9. The three arrays are indexed by the same column
    ''' number and must be kept the same length.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel9 As ValidationLevel
        Get
            If _columnValidationTask(9) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(9).HasValue Then
                _columnValidationTask(9) = RequestUpdateValidation(9, Sub(level As ValidationLevel, message As String)
                                                                          _columnValidationTask(9) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(9), level) Then
                                                                              _columnValidationLevels(9) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel9"))
                                                                              OnPropertyChanged("IsColValid9")
                                                                          End If
                                                                          If _columnValidationMessages(9) <> message Then
                                                                              _columnValidationMessages(9) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage9"))
                                                                          End If
                                                                      End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(9).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 10, in slot 10. Only the callback clears the pending marker, so
    ''' if the callback is never invoked, this property keeps returning None.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel10 As ValidationLevel
        Get
            If _columnValidationTask(10) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(10).HasValue Then
                _columnValidationTask(10) = RequestUpdateValidation(10, Sub(level As ValidationLevel, message As String)
                                                                            _columnValidationTask(10) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(10), level) Then
                                                                                _columnValidationLevels(10) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel10"))
                                                                                OnPropertyChanged("IsColValid10")
                                                                            End If
                                                                            If _columnValidationMessages(10) <> message Then
                                                                                _columnValidationMessages(10) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage10"))
                                                                            End If
                                                                        End Sub)
                Return ValidationLevel.None
            Else
                Return _columnValidationLevels(10).Value
            End If
        End Get
    End Property

    ''' <summary>
    ''' Validation level for column 11, the highest column read here, so all three validation arrays
    ''' need at least 12 entries or reads of this property throw IndexOutOfRangeException.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel11 As ValidationLevel
        Get
            If _columnValidationTask(11) IsNot Nothing Then
                Return ValidationLevel.None
            ElseIf Not _columnValidationLevels(11).HasValue Then
                _columnValidationTask(11) = RequestUpdateValidation(11, Sub(level As ValidationLevel, message As String)
                                                                            _columnValidationTask(11) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(11), level) Then
                                                                                _columnValidationLevels(11) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel11"))
                                                                                OnPropertyChanged("IsColValid11")
                                                                            End If
                                                                            If _columnValidationMessages(11) <> message Then
                                                                                _columnValidationMessages(11) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage11"))
                                                                            End If
                                                                        End Sub)
                Return ValidationLevel.None
            Else
                ' Returns the cached level for column 11; reaching this branch means no request is
                ' pending and a result has already been stored.
                Return _columnValidationLevels(11).Value
            End If
        End Get
    End Property
#End Region

End Class
End Namespace
