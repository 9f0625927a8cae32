' Exposes one table row's cell values for columns 40 to 49 and its cell background brushes for
' columns 0 to 30 as bindable properties, each backed by a slot in an index-aligned array. Reading
' a slot that is still Nothing asks the presenter to produce the value, through
' RequestUpdateColumn or RequestUpdateCellBackground. That call gets a callback which stores the
' result and raises PropertyChanged under the property's name, so a bound view reads the property
' again once the value arrives. Writing a value column fills its slot and forwards the value
' through ColumnValue, under the id found at the same index of _columnIds. Background properties
' are read-only and report Brushes.Transparent as Nothing.
Option Explicit On
Option Strict Off
Option Infer Off

Imports System.ComponentModel
Imports SolbeLia.ObveVik.Providers
Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Library.Common
Imports SolbeLia.Interfaces.Cad.Collections


Imports System.Windows
Imports System.Windows.Media
Imports System.Runtime.CompilerServices

Imports SolbeLia.ObveVik

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class TableViewItemPresenter
   Inherits SolbeLia.Library.PresenterBase

   ''' <summary>
   ''' Cache of cell values indexed by column number, where Nothing in a slot means the value has
   ''' not been obtained yet and makes the getter ask for it. The array reference is ReadOnly, but
   ''' its slots are written by the setters and by the update callbacks. Every index used below, 40
   ''' to 49, must lie within the array's bounds, or the getter and setter throw
   ''' IndexOutOfRangeException.
   ''' </summary>
   Private ReadOnly _columnValues() As Object

   ''' <summary>
   ''' Column ids aligned by index with _columnValues: the setter for column n forwards its value to
   ''' ColumnValue under _columnIds(n), so slot 40 here must hold the id of the same column that
   ''' Col40 caches. CLSCompliant(False) is needed because a protected member whose name begins with
   ''' an underscore is not CLS-compliant.
   ''' </summary>
   <CLSCompliant(False)> Protected _columnIds() As String

   ''' <summary>
   ''' Cache of per-cell background brushes indexed by column number, 0 to 30 below. Nothing marks a
   ''' slot not yet obtained. Brushes.Transparent marks a slot obtained with no background: the
   ''' getters turn it into Nothing, but the slot stays filled, so no new request is made.
   ''' </summary>
   Private ReadOnly _cellBackgrounds() As Brush

#Region "Column40"

   ''' <summary>
   ''' Lazily loaded, bindable value of column 40. It is Overridable, so a derived class can replace
   ''' the get and set logic; an override that skips this code also skips the cache and the
   ''' ColumnValue write-through.
   ''' </summary>
   Public Overridable Property Col40 As Object
      Get
         ' Only an empty slot triggers a request. Once a non-Nothing value is cached, reads are
         ' served from the cache, and no further request is made until the slot is set back to
         ' Nothing.
         If _columnValues(40) Is Nothing Then
            ' The callback is what fills the cache: RequestUpdateColumn receives the index and
            ' this lambda, and the value reaches the slot only when the lambda is invoked. Reading
            ' Col40 twice before that happens sends two requests, because the slot is still
            ' Nothing both times.
            Me.RequestUpdateColumn(40, Sub(o As Object)
                                          ' This is a reference comparison, not value equality.
                                          ' For a boxed number, delivering 5 when 5 is already
                                          ' cached still counts as a change, because each boxing
                                          ' creates a new object, so PropertyChanged is raised
                                          ' again. Delivering the exact cached instance raises
                                          ' nothing, and delivering Nothing over an empty slot
                                          ' also raises nothing and leaves the slot empty.
                                          If _columnValues(40) IsNot o Then
                                             _columnValues(40) = o
                                             ' The event name must spell the property exactly,
                                             ' Col40, or a WPF binding will not read it again;
                                             ' renaming the property means changing this string
                                             ' too.
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col40"))
                                          End If
                                       End Sub)
         End If

         ' If the callback ran before RequestUpdateColumn returned, this returns the fresh value.
         ' Otherwise it returns Nothing for now, and the later PropertyChanged makes the binding
         ' read again and hit the filled cache.
         Return _columnValues(40)
      End Get
      Set(ByVal value As Object)
         ' The cache is written before ColumnValue, so a following get returns the new value
         ' without a request. Setting Nothing empties the slot, and the next get requests the
         ' value again. No PropertyChanged is raised on this path.
         _columnValues(40) = value
         ' Forwards the value under the id stored at index 40, not under the property name. If
         ' ColumnValue throws, the cache already holds the new value.
         Me.ColumnValue(_columnIds(40)) = value
      End Set
   End Property

#End Region

#Region "Column41"

   ''' <summary>
   ''' Bindable value of column 41, cached in slot 41 and announced as Col41.
   ''' </summary>
   Public Overridable Property Col41 As Object
      Get
         If _columnValues(41) Is Nothing Then
            ' Example: a first read with slot 41 empty calls RequestUpdateColumn(41, callback). If
            ' the callback later delivers 12.5, the slot becomes 12.5 and Col41 is announced, and
            ' the next read returns 12.5 without a new request.
            Me.RequestUpdateColumn(41, Sub(o As Object)
                                          If _columnValues(41) IsNot o Then
                                             _columnValues(41) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col41"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(41)
      End Get
      Set(ByVal value As Object)
         _columnValues(41) = value
         ' The id is looked up at write time, so if a derived class changes _columnIds(41), later
         ' sets go to the new id and earlier ones are unaffected.
         Me.ColumnValue(_columnIds(41)) = value
      End Set
   End Property

#End Region

#Region "Column42"

   ''' <summary>
   ''' Bindable value of column 42, cached in slot 42 and announced as Col42.
   ''' </summary>
   Public Overridable Property Col42 As Object
      Get
         If _columnValues(42) Is Nothing Then
            ' The lambda uses instance members and so captures Me; a pending request keeps this
            ' presenter reachable for as long as whoever holds the callback keeps it.
            Me.RequestUpdateColumn(42, Sub(o As Object)
                                          If _columnValues(42) IsNot o Then
                                             _columnValues(42) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col42"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(42)
      End Get
      Set(ByVal value As Object)
         ' There is no change check on the set path, unlike the callback: assigning the object
         ' already cached still calls ColumnValue.
         _columnValues(42) = value
         Me.ColumnValue(_columnIds(42)) = value
      End Set
   End Property

#End Region

#Region "Column43"

   ''' <summary>
   ''' Bindable value of column 43, cached in slot 43 and announced as Col43.
   ''' </summary>
   Public Overridable Property Col43 As Object
      Get
         If _columnValues(43) Is Nothing Then
            Me.RequestUpdateColumn(43, Sub(o As Object)
                                          ' The check compares against the slot at the moment the
                                          ' callback runs. If the setter stores a value while a
                                          ' request is pending, the callback's result replaces it
                                          ' when the two objects differ, and Col43 is announced.
                                          If _columnValues(43) IsNot o Then
                                             _columnValues(43) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col43"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(43)
      End Get
      Set(ByVal value As Object)
         _columnValues(43) = value
         Me.ColumnValue(_columnIds(43)) = value
      End Set
   End Property

#End Region

#Region "Column44"

   ''' <summary>
   ''' Bindable value of column 44, cached in slot 44 and announced as Col44.
   ''' </summary>
   Public Overridable Property Col44 As Object
      Get
         If _columnValues(44) Is Nothing Then
            ' If an earlier callback delivered Nothing, the slot is still empty, so every read of
            ' Col44 issues another request.
            Me.RequestUpdateColumn(44, Sub(o As Object)
                                          If _columnValues(44) IsNot o Then
                                             _columnValues(44) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col44"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(44)
      End Get
      Set(ByVal value As Object)
         _columnValues(44) = value
         Me.ColumnValue(_columnIds(44)) = value
      End Set
   End Property

#End Region

#Region "Column45"

   ''' <summary>
   ''' Bindable value of column 45, cached in slot 45 and announced as Col45.
   ''' </summary>
   Public Overridable Property Col45 As Object
      Get
         If _columnValues(45) Is Nothing Then
            Me.RequestUpdateColumn(45, Sub(o As Object)
                                          ' If a value is already cached and the callback delivers
                                          ' Nothing, the slot is cleared and Col45 is announced,
                                          ' since Nothing IsNot the cached object; the next read
                                          ' then requests again.
                                          If _columnValues(45) IsNot o Then
                                             _columnValues(45) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col45"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(45)
      End Get
      Set(ByVal value As Object)
         _columnValues(45) = value
         Me.ColumnValue(_columnIds(45)) = value
      End Set
   End Property

#End Region

#Region "Column46"

   ''' <summary>
   ''' Bindable value of column 46, cached in slot 46 and announced as Col46; it follows the same
   ''' request, notify and write-through steps as Col40.
   ''' </summary>
   Public Overridable Property Col46 As Object
      Get
         If _columnValues(46) Is Nothing Then
            Me.RequestUpdateColumn(46, Sub(o As Object)
                                          If _columnValues(46) IsNot o Then
                                             _columnValues(46) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col46"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(46)
      End Get
      Set(ByVal value As Object)
         _columnValues(46) = value
         Me.ColumnValue(_columnIds(46)) = value
      End Set
   End Property

#End Region

#Region "Column47"

   ''' <summary>
   ''' Bindable value of column 47. The getter returns the same reference the callback or setter
   ''' stored, so changes made to a mutable returned object show up in the cache without any
   ''' PropertyChanged.
   ''' </summary>
   Public Overridable Property Col47 As Object
      Get
         If _columnValues(47) Is Nothing Then
            Me.RequestUpdateColumn(47, Sub(o As Object)
                                          If _columnValues(47) IsNot o Then
                                             _columnValues(47) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col47"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(47)
      End Get
      Set(ByVal value As Object)
         _columnValues(47) = value
         Me.ColumnValue(_columnIds(47)) = value
      End Set
   End Property

#End Region

#Region "Column48"

   ''' <summary>
   ''' Bindable value of column 48, cached in slot 48; its setter writes through under
   ''' _columnIds(48), which must be within that array's bounds.
   ''' </summary>
   Public Overridable Property Col48 As Object
      Get
         If _columnValues(48) Is Nothing Then
            Me.RequestUpdateColumn(48, Sub(o As Object)
                                          If _columnValues(48) IsNot o Then
                                             _columnValues(48) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col48"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(48)
      End Get
      Set(ByVal value As Object)
         _columnValues(48) = value
         Me.ColumnValue(_columnIds(48)) = value
      End Set
   End Property

#End Region

#Region "Column49"

   ''' <summary>
   ''' Bindable value of column 49, the highest value index used here, so both _columnValues and
   ''' _columnIds need at least 50 slots.
   ''' </summary>
   Public Overridable Property Col49 As Object
      Get
         If _columnValues(49) Is Nothing Then
            Me.RequestUpdateColumn(49, Sub(o As Object)
                                          If _columnValues(49) IsNot o Then
                                             _columnValues(49) = o
                                             Me.OnPropertyChanged(New PropertyChangedEventArgs("Col49"))
                                          End If
                                       End Sub)
         End If

         Return _columnValues(49)
      End Get
      Set(ByVal value As Object)
         _columnValues(49) = value
         Me.ColumnValue(_columnIds(49)) = value
      End Set
   End Property

#End Region

#Region "Column0"

   ''' <summary>
   ''' Lazily loaded background brush for cell 0. It is read-only to bindings; the slot is filled
   ''' only by the callback passed to RequestUpdateCellBackground.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor0 As Brush
      Get
         ' Brushes.Transparent is not Nothing, so a cell already known to have no background is
         ' not requested again.
         If (_cellBackgrounds(0) Is Nothing) Then
            ' Example: the first read finds slot 0 empty and requests it. If the callback delivers
            ' Brushes.Transparent, the slot stores it and CellBackgroundColor0 is announced, and
            ' the next read returns Nothing without another request.
            RequestUpdateCellBackground(0, Sub(o As Brush)
                                              ' Reference check: a different brush object with the
                                              ' same color still counts as a change and raises the
                                              ' event again.
                                              If (_cellBackgrounds(0) IsNot o) Then
                                                 _cellBackgrounds(0) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor0"))
                                              End If
                                           End Sub)
         End If

         ' Only a reference match with Brushes.Transparent is mapped to Nothing; a separately
         ' created brush with a transparent color is returned as it is. The slot itself keeps
         ' Transparent, which separates a fetched empty background from one not yet fetched.
         Return If(_cellBackgrounds(0) Is Brushes.Transparent, Nothing, _cellBackgrounds(0))
      End Get
   End Property

#End Region

#Region "Column1"

   ''' <summary>
   ''' Background of cell 1. With no setter, the only way to change it is a callback from
   ''' RequestUpdateCellBackground(1, ...).
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor1 As Brush
      Get
         If (_cellBackgrounds(1) Is Nothing) Then
            RequestUpdateCellBackground(1, Sub(o As Brush)
                                              If (_cellBackgrounds(1) IsNot o) Then
                                                 _cellBackgrounds(1) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor1"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(1) Is Brushes.Transparent, Nothing, _cellBackgrounds(1))
      End Get
   End Property

#End Region

#Region "Column2"

   ''' <summary>
   ''' Background of cell 2. Once the slot is filled, nothing in this property clears it, so no new
   ''' request is issued for cell 2.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor2 As Brush
      Get
         If (_cellBackgrounds(2) Is Nothing) Then
            RequestUpdateCellBackground(2, Sub(o As Brush)
                                              If (_cellBackgrounds(2) IsNot o) Then
                                                 _cellBackgrounds(2) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor2"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(2) Is Brushes.Transparent, Nothing, _cellBackgrounds(2))
      End Get
   End Property

#End Region

#Region "Column3"

   ''' <summary>
   ''' Background of cell 3. If the callback delivers Nothing to an empty slot, it stays empty, and
   ''' the next read requests again.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor3 As Brush
      Get
         If (_cellBackgrounds(3) Is Nothing) Then
            RequestUpdateCellBackground(3, Sub(o As Brush)
                                              If (_cellBackgrounds(3) IsNot o) Then
                                                 _cellBackgrounds(3) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor3"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(3) Is Brushes.Transparent, Nothing, _cellBackgrounds(3))
      End Get
   End Property

#End Region

#Region "Column4"

   ''' <summary>
   ''' Background of cell 4, returned as the same brush instance the callback stored.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor4 As Brush
      Get
         If (_cellBackgrounds(4) Is Nothing) Then
            RequestUpdateCellBackground(4, Sub(o As Brush)
                                              If (_cellBackgrounds(4) IsNot o) Then
                                                 _cellBackgrounds(4) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor4"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(4) Is Brushes.Transparent, Nothing, _cellBackgrounds(4))
      End Get
   End Property

#End Region

#Region "Column5"

   ''' <summary>
   ''' Background of cell 5; two reads before the callback runs issue two requests for index 5.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor5 As Brush
      Get
         If (_cellBackgrounds(5) Is Nothing) Then
            RequestUpdateCellBackground(5, Sub(o As Brush)
                                              If (_cellBackgrounds(5) IsNot o) Then
                                                 _cellBackgrounds(5) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor5"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(5) Is Brushes.Transparent, Nothing, _cellBackgrounds(5))
      End Get
   End Property

#End Region

#Region "Column6"

   ''' <summary>
   ''' Background of cell 6, announced as CellBackgroundColor6, which must match the property name
   ''' for bindings to refresh.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor6 As Brush
      Get
         If (_cellBackgrounds(6) Is Nothing) Then
            RequestUpdateCellBackground(6, Sub(o As Brush)
                                              If (_cellBackgrounds(6) IsNot o) Then
                                                 _cellBackgrounds(6) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor6"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(6) Is Brushes.Transparent, Nothing, _cellBackgrounds(6))
      End Get
   End Property

#End Region

#Region "Column7"

   ''' <summary>
   ''' Background of cell 7. If the callback runs before RequestUpdateCellBackground returns, the
   ''' first read already gets the brush.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor7 As Brush
      Get
         If (_cellBackgrounds(7) Is Nothing) Then
            RequestUpdateCellBackground(7, Sub(o As Brush)
                                              If (_cellBackgrounds(7) IsNot o) Then
                                                 _cellBackgrounds(7) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor7"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(7) Is Brushes.Transparent, Nothing, _cellBackgrounds(7))
      End Get
   End Property

#End Region

#Region "Column8"

   ''' <summary>
   ''' Background of cell 8. A later callback delivering a different brush replaces the cached one
   ''' and announces the change again.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor8 As Brush
      Get
         If (_cellBackgrounds(8) Is Nothing) Then
            RequestUpdateCellBackground(8, Sub(o As Brush)
                                              If (_cellBackgrounds(8) IsNot o) Then
                                                 _cellBackgrounds(8) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor8"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(8) Is Brushes.Transparent, Nothing, _cellBackgrounds(8))
      End Get
   End Property

#End Region

#Region "Column9"

   ''' <summary>
   ''' Background of cell 9; its callback captures Me, so a pending request keeps this presenter
   ''' reachable.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor9 As Brush
      Get
         If (_cellBackgrounds(9) Is Nothing) Then
            RequestUpdateCellBackground(9, Sub(o As Brush)
                                              If (_cellBackgrounds(9) IsNot o) Then
                                                 _cellBackgrounds(9) = o
                                                 OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor9"))
                                              End If
                                           End Sub)
         End If

         Return If(_cellBackgrounds(9) Is Brushes.Transparent, Nothing, _cellBackgrounds(9))
      End Get
   End Property

#End Region

#Region "Column10"

   ''' <summary>
   ''' Background of cell 10, cached in _cellBackgrounds(10); a transparent result reads as Nothing.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor10 As Brush
      Get
         If (_cellBackgrounds(10) Is Nothing) Then
            RequestUpdateCellBackground(10, Sub(o As Brush)
                                               If (_cellBackgrounds(10) IsNot o) Then
                                                  _cellBackgrounds(10) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor10"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(10) Is Brushes.Transparent, Nothing, _cellBackgrounds(10))
      End Get
   End Property

#End Region

#Region "Column11"

   ''' <summary>
   ''' Background of cell 11; a callback delivering Nothing after a brush was cached empties the
   ''' slot and triggers a request on the next read.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor11 As Brush
      Get
         If (_cellBackgrounds(11) Is Nothing) Then
            RequestUpdateCellBackground(11, Sub(o As Brush)
                                               If (_cellBackgrounds(11) IsNot o) Then
                                                  _cellBackgrounds(11) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor11"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(11) Is Brushes.Transparent, Nothing, _cellBackgrounds(11))
      End Get
   End Property

#End Region

#Region "Column12"

   ''' <summary>
   ''' Background of cell 12, filled only through RequestUpdateCellBackground(12, ...).
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor12 As Brush
      Get
         If (_cellBackgrounds(12) Is Nothing) Then
            RequestUpdateCellBackground(12, Sub(o As Brush)
                                               If (_cellBackgrounds(12) IsNot o) Then
                                                  _cellBackgrounds(12) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor12"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(12) Is Brushes.Transparent, Nothing, _cellBackgrounds(12))
      End Get
   End Property

#End Region

#Region "Column13"

   ''' <summary>
   ''' Background of cell 13; delivering the same brush instance again raises no PropertyChanged.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor13 As Brush
      Get
         If (_cellBackgrounds(13) Is Nothing) Then
            RequestUpdateCellBackground(13, Sub(o As Brush)
                                               If (_cellBackgrounds(13) IsNot o) Then
                                                  _cellBackgrounds(13) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor13"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(13) Is Brushes.Transparent, Nothing, _cellBackgrounds(13))
      End Get
   End Property

#End Region

#Region "Column14"

   ''' <summary>
   ''' Background of cell 14, announced as CellBackgroundColor14 when its slot changes.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor14 As Brush
      Get
         If (_cellBackgrounds(14) Is Nothing) Then
            RequestUpdateCellBackground(14, Sub(o As Brush)
                                               If (_cellBackgrounds(14) IsNot o) Then
                                                  _cellBackgrounds(14) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor14"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(14) Is Brushes.Transparent, Nothing, _cellBackgrounds(14))
      End Get
   End Property

#End Region

#Region "Column15"

   ''' <summary>
   ''' Background of cell 15; the first read returns Nothing unless the callback ran before the
   ''' request call returned.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor15 As Brush
      Get
         If (_cellBackgrounds(15) Is Nothing) Then
            RequestUpdateCellBackground(15, Sub(o As Brush)
                                               If (_cellBackgrounds(15) IsNot o) Then
                                                  _cellBackgrounds(15) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor15"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(15) Is Brushes.Transparent, Nothing, _cellBackgrounds(15))
      End Get
   End Property

#End Region

#Region "Column16"

   ''' <summary>
   ''' Background of cell 16, using index 16 for both the request and the cache slot.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor16 As Brush
      Get
         If (_cellBackgrounds(16) Is Nothing) Then
            RequestUpdateCellBackground(16, Sub(o As Brush)
                                               If (_cellBackgrounds(16) IsNot o) Then
                                                  _cellBackgrounds(16) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor16"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(16) Is Brushes.Transparent, Nothing, _cellBackgrounds(16))
      End Get
   End Property

#End Region

#Region "Column17"

   ''' <summary>
   ''' Background of cell 17; Brushes.Transparent in the slot reads as Nothing and stops further
   ''' requests.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor17 As Brush
      Get
         If (_cellBackgrounds(17) Is Nothing) Then
            RequestUpdateCellBackground(17, Sub(o As Brush)
                                               If (_cellBackgrounds(17) IsNot o) Then
                                                  _cellBackgrounds(17) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor17"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(17) Is Brushes.Transparent, Nothing, _cellBackgrounds(17))
      End Get
   End Property

#End Region

#Region "Column18"

   ''' <summary>
   ''' Background of cell 18, cached in _cellBackgrounds(18).
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor18 As Brush
      Get
         If (_cellBackgrounds(18) Is Nothing) Then
            RequestUpdateCellBackground(18, Sub(o As Brush)
                                               If (_cellBackgrounds(18) IsNot o) Then
                                                  _cellBackgrounds(18) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor18"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(18) Is Brushes.Transparent, Nothing, _cellBackgrounds(18))
      End Get
   End Property

#End Region

#Region "Column19"

   ''' <summary>
   ''' Background of cell 19; a new brush object with unchanged color still triggers a notification
   ''' because the comparison is by reference.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor19 As Brush
      Get
         If (_cellBackgrounds(19) Is Nothing) Then
            RequestUpdateCellBackground(19, Sub(o As Brush)
                                               If (_cellBackgrounds(19) IsNot o) Then
                                                  _cellBackgrounds(19) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor19"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(19) Is Brushes.Transparent, Nothing, _cellBackgrounds(19))
      End Get
   End Property

#End Region

#Region "Column20"

   ''' <summary>
   ''' Background of cell 20, announced as CellBackgroundColor20.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor20 As Brush
      Get
         If (_cellBackgrounds(20) Is Nothing) Then
            RequestUpdateCellBackground(20, Sub(o As Brush)
                                               If (_cellBackgrounds(20) IsNot o) Then
                                                  _cellBackgrounds(20) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor20"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(20) Is Brushes.Transparent, Nothing, _cellBackgrounds(20))
      End Get
   End Property

#End Region

#Region "Column21"

   ''' <summary>
   ''' Background of cell 21, requested through index 21 on the first read while the slot is empty.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor21 As Brush
      Get
         If (_cellBackgrounds(21) Is Nothing) Then
            RequestUpdateCellBackground(21, Sub(o As Brush)
                                               If (_cellBackgrounds(21) IsNot o) Then
                                                  _cellBackgrounds(21) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor21"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(21) Is Brushes.Transparent, Nothing, _cellBackgrounds(21))
      End Get
   End Property

#End Region

#Region "Column22"

   ''' <summary>
   ''' Background of cell 22; the cached brush is returned directly unless it is
   ''' Brushes.Transparent.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor22 As Brush
      Get
         If (_cellBackgrounds(22) Is Nothing) Then
            RequestUpdateCellBackground(22, Sub(o As Brush)
                                               If (_cellBackgrounds(22) IsNot o) Then
                                                  _cellBackgrounds(22) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor22"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(22) Is Brushes.Transparent, Nothing, _cellBackgrounds(22))
      End Get
   End Property

#End Region

#Region "Column23"

   ''' <summary>
   ''' Background of cell 23; the event name CellBackgroundColor23 must match this property exactly.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor23 As Brush
      Get
         If (_cellBackgrounds(23) Is Nothing) Then
            RequestUpdateCellBackground(23, Sub(o As Brush)
                                               If (_cellBackgrounds(23) IsNot o) Then
                                                  _cellBackgrounds(23) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor23"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(23) Is Brushes.Transparent, Nothing, _cellBackgrounds(23))
      End Get
   End Property

#End Region

#Region "Column24"

   ''' <summary>
   ''' Background of cell 24, filled by its callback and never by a setter.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor24 As Brush
      Get
         If (_cellBackgrounds(24) Is Nothing) Then
            RequestUpdateCellBackground(24, Sub(o As Brush)
                                               If (_cellBackgrounds(24) IsNot o) Then
                                                  _cellBackgrounds(24) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor24"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(24) Is Brushes.Transparent, Nothing, _cellBackgrounds(24))
      End Get
   End Property

#End Region

#Region "Column25"

   ''' <summary>
   ''' Background of cell 25; an empty slot here sends a request on every read until a non-Nothing
   ''' brush arrives.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor25 As Brush
      Get
         If (_cellBackgrounds(25) Is Nothing) Then
            RequestUpdateCellBackground(25, Sub(o As Brush)
                                               If (_cellBackgrounds(25) IsNot o) Then
                                                  _cellBackgrounds(25) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor25"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(25) Is Brushes.Transparent, Nothing, _cellBackgrounds(25))
      End Get
   End Property

#End Region

#Region "Column26"

   ''' <summary>
   ''' Background of cell 26, cached at index 26 of _cellBackgrounds.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor26 As Brush
      Get
         If (_cellBackgrounds(26) Is Nothing) Then
            RequestUpdateCellBackground(26, Sub(o As Brush)
                                               If (_cellBackgrounds(26) IsNot o) Then
                                                  _cellBackgrounds(26) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor26"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(26) Is Brushes.Transparent, Nothing, _cellBackgrounds(26))
      End Get
   End Property

#End Region

#Region "Column27"

   ''' <summary>
   ''' Background of cell 27; a transparent result is kept in the slot but reported as Nothing.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor27 As Brush
      Get
         If (_cellBackgrounds(27) Is Nothing) Then
            RequestUpdateCellBackground(27, Sub(o As Brush)
                                               If (_cellBackgrounds(27) IsNot o) Then
                                                  _cellBackgrounds(27) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor27"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(27) Is Brushes.Transparent, Nothing, _cellBackgrounds(27))
      End Get
   End Property

#End Region

#Region "Column28"

   ''' <summary>
   ''' Background of cell 28, announced as CellBackgroundColor28 when its callback changes the slot.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor28 As Brush
      Get
         If (_cellBackgrounds(28) Is Nothing) Then
            RequestUpdateCellBackground(28, Sub(o As Brush)
                                               If (_cellBackgrounds(28) IsNot o) Then
                                                  _cellBackgrounds(28) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor28"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(28) Is Brushes.Transparent, Nothing, _cellBackgrounds(28))
      End Get
   End Property

#End Region

#Region "Column29"

   ''' <summary>
   ''' Background of cell 29, requested with index 29.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor29 As Brush
      Get
         If (_cellBackgrounds(29) Is Nothing) Then
            RequestUpdateCellBackground(29, Sub(o As Brush)
                                               If (_cellBackgrounds(29) IsNot o) Then
                                                  _cellBackgrounds(29) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor29"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(29) Is Brushes.Transparent, Nothing, _cellBackgrounds(29))
      End Get
   End Property

#End Region

#Region "Column30"

   ''' <summary>
   ''' Background of cell 30, the highest background index used here, so _cellBackgrounds needs at
   ''' least 31 slots.
   ''' </summary>
   Public ReadOnly Property CellBackgroundColor30 As Brush
      Get
         If (_cellBackgrounds(30) Is Nothing) Then
            RequestUpdateCellBackground(30, Sub(o As Brush)
                                               If (_cellBackgrounds(30) IsNot o) Then
                                                  _cellBackgrounds(30) = o
                                                  OnPropertyChanged(New PropertyChangedEventArgs("CellBackgroundColor30"))
                                               End If
                                            End Sub)
         End If

         Return If(_cellBackgrounds(30) Is Brushes.Transparent, Nothing, _cellBackgrounds(30))
      End Get
   End Property

#End Region

End Class
End Namespace
