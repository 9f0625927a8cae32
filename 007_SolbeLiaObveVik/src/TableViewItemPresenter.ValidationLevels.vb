' Exposes a validation level for each table column numbered 12 through 35, requested lazily and
' cached per column. Each ColumnValidationLevelN getter reads three per-index slots that it shares
' with its handler: a pending-task slot, a nullable cached level and a cached message. On the
' first read that finds neither a task nor a level, the getter calls RequestUpdateValidation for
' its index and passes the matching ApplyResultHandlerN. Until a level is cached, the getter
' returns the default ValidationLevel. The handler clears the task slot, stores whatever changed
' and raises PropertyChanged, so bindings read the getter again and now get the cached value.
Imports System.ComponentModel
Imports System.Windows.Threading

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class TableViewItemPresenter
        Inherits Library.PresenterBase

#Region "Fields"

#End Region

#Region "Properties"

        ''' <summary>
        ''' Works as a three-way state check on slot 12: a request in flight, nothing known yet, or
        ''' a cached level. Both non-cached branches return Nothing. ValidationLevel sits in a
        ''' Nullable array, so it is a value type, and Nothing is its default value. A caller
        ''' therefore cannot tell "still waiting" from a genuine default level through this property
        ''' alone.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel12 As ValidationLevel
            Get
                ' The pending check comes before the cache check. While a request for column 12 is
                ' outstanding, the getter reports the default even if an older level is still
                ' stored in the slot.
                If _columnValidationTask(12) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(12).HasValue Then
                    ' Starts the request for this column and records what RequestUpdateValidation
                    ' returns as the in-flight marker, so the next read takes the first branch
                    ' instead of issuing a duplicate. AddressOf binds ApplyResultHandler12 to this
                    ' instance, so the result lands in this presenter's slot 12.
                    _columnValidationTask(12) = RequestUpdateValidation(12, AddressOf ApplyResultHandler12)
                    Return Nothing
                Else
                    ' Once a level is cached, reads start no new request. Another request happens
                    ' only after slot 12 holds neither a value nor a task marker.
                    Return _columnValidationLevels(12).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Receives the outcome of the column-12 request. On first use the level slot is empty, so
        ''' the getter returns the default and starts a request. When this handler runs with level L
        ''' and message M, Nullable.Equals compares an empty Nullable with L and yields False. L is
        ''' stored and both level notifications fire, and M is stored if it differs from the cached
        ''' message. A binding that re-reads ColumnValidationLevel12 then finds no task and a value,
        ''' and gets L.
        ''' </summary>
        Private Sub ApplyResultHandler12(ByVal level As ValidationLevel, ByVal message As String)
            ' Cleared first, before any notification, so listeners that re-read the getter inside
            ' the PropertyChanged callbacks below see no pending request and receive the cached
            ' level rather than the default. It is cleared even when neither value changes.
            _columnValidationTask(12) = Nothing
            ' Nullable.Equals treats an empty slot as different from any level, so the first
            ' result is always stored and announced. A repeat of the same level raises nothing.
            If Not Nullable.Equals(_columnValidationLevels(12), level) Then
                _columnValidationLevels(12) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel12)))
                ' Raised by string rather than NameOf, and only alongside the level notification.
                ' A change to the message alone does not refresh bindings on IsColValid12.
                OnPropertyChanged("IsColValid12")
            End If
            ' Checked independently of the level, so one call can raise the level notifications,
            ' the message notification, both or neither. VB's <> on strings treats Nothing and an
            ' empty string as equal, so switching between those two raises nothing.
            If _columnValidationMessages(12) <> message Then
                _columnValidationMessages(12) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage12)))
            End If
        End Sub
        ''' <summary>
        ''' Same lazy state check as column 12, on index 13 of each array. Every index 13 in this
        ''' getter and its handler must agree, or a result would be cached under one column while
        ''' another column is notified.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel13 As ValidationLevel
            Get
                If _columnValidationTask(13) IsNot Nothing Then
                    ' A second read while the first request is pending lands here. It returns the
                    ' default again and starts nothing, so repeated binding reads cause at most
                    ' one outstanding request for this column.
                    Return Nothing
                ElseIf Not _columnValidationLevels(13).HasValue Then
                    _columnValidationTask(13) = RequestUpdateValidation(13, AddressOf ApplyResultHandler13)
                    Return Nothing
                Else
                    Return _columnValidationLevels(13).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Example of a repeated result: slot 13 already holds level L and this handler runs with L
        ''' again. Nullable.Equals yields True, so neither ColumnValidationLevel13 nor IsColValid13
        ''' is raised, and only the task slot is cleared.
        ''' </summary>
        Private Sub ApplyResultHandler13(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(13) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(13), level) Then
                _columnValidationLevels(13) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel13)))
                OnPropertyChanged("IsColValid13")
            End If
            If _columnValidationMessages(13) <> message Then
                _columnValidationMessages(13) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage13)))
            End If
        End Sub
        ''' <summary>
        ''' Column 14 variant of the lazily requested level. Reading it from a binding is itself
        ''' what starts validation for this column.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel14 As ValidationLevel
            Get
                If _columnValidationTask(14) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(14).HasValue Then
                    _columnValidationTask(14) = RequestUpdateValidation(14, AddressOf ApplyResultHandler14)
                    Return Nothing
                Else
                    Return _columnValidationLevels(14).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Example where only the message changes: the cache holds level L and message "a", and the
        ''' result is (L, "b"). The level test finds the levels equal and skips both level
        ''' notifications. The message test stores "b" and raises ColumnValidationMessage14 alone.
        ''' </summary>
        Private Sub ApplyResultHandler14(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(14) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(14), level) Then
                _columnValidationLevels(14) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel14)))
                OnPropertyChanged("IsColValid14")
            End If
            If _columnValidationMessages(14) <> message Then
                _columnValidationMessages(14) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage14)))
            End If
        End Sub
        ''' <summary>
        ''' When no task and no level exist, the column 15 getter requests validation and still
        ''' returns the default in that same read. The real level reaches the caller only through
        ''' the later notification.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel15 As ValidationLevel
            Get
                If _columnValidationTask(15) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(15).HasValue Then
                    _columnValidationTask(15) = RequestUpdateValidation(15, AddressOf ApplyResultHandler15)
                    Return Nothing
                Else
                    Return _columnValidationLevels(15).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' The level parameter is not nullable, so after this handler's first run slot 15 always
        ''' holds a value and the getter stops issuing requests for column 15.
        ''' </summary>
        Private Sub ApplyResultHandler15(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(15) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(15), level) Then
                _columnValidationLevels(15) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel15)))
                OnPropertyChanged("IsColValid15")
            End If
            ' Example: a cached message of Nothing and an incoming "" compare equal under VB
            ' string comparison. The slot keeps Nothing and no ColumnValidationMessage15
            ' notification is raised.
            If _columnValidationMessages(15) <> message Then
                _columnValidationMessages(15) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage15)))
            End If
        End Sub
        ''' <summary>
        ''' Column 16 level, backed by index 16 of the task, level and message arrays that all the
        ''' getters and handlers in this file share.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel16 As ValidationLevel
            Get
                If _columnValidationTask(16) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(16).HasValue Then
                    _columnValidationTask(16) = RequestUpdateValidation(16, AddressOf ApplyResultHandler16)
                    Return Nothing
                Else
                    Return _columnValidationLevels(16).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler16(ByVal level As ValidationLevel, ByVal message As String)
            ' Cleared on every result, whether anything changed or not. While this slot stays set,
            ' the getter's first branch keeps returning the default for column 16.
            _columnValidationTask(16) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(16), level) Then
                _columnValidationLevels(16) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel16)))
                OnPropertyChanged("IsColValid16")
            End If
            If _columnValidationMessages(16) <> message Then
                _columnValidationMessages(16) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage16)))
            End If
        End Sub
        ''' <summary>
        ''' Column 17 version of the getter, which tests pending task, then missing level, then
        ''' cached level, in that order.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel17 As ValidationLevel
            Get
                If _columnValidationTask(17) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(17).HasValue Then
                    _columnValidationTask(17) = RequestUpdateValidation(17, AddressOf ApplyResultHandler17)
                    Return Nothing
                Else
                    Return _columnValidationLevels(17).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Example with a changed level: slot 17 holds L1 and the result carries L2.
        ''' Nullable.Equals yields False, and L2 is stored before the two notifications, so
        ''' listeners that read the getter already see L2.
        ''' </summary>
        Private Sub ApplyResultHandler17(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(17) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(17), level) Then
                _columnValidationLevels(17) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel17)))
                OnPropertyChanged("IsColValid17")
            End If
            If _columnValidationMessages(17) <> message Then
                _columnValidationMessages(17) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage17)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel18 As ValidationLevel
            Get
                If _columnValidationTask(18) IsNot Nothing Then
                    ' The property type is the non-nullable ValidationLevel, so a pending state is
                    ' reported as its default value rather than as an empty result.
                    Return Nothing
                ElseIf Not _columnValidationLevels(18).HasValue Then
                    _columnValidationTask(18) = RequestUpdateValidation(18, AddressOf ApplyResultHandler18)
                    Return Nothing
                Else
                    Return _columnValidationLevels(18).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Handler for column 18. The three fields it writes are the ones its getter reads, and no
        ''' other member in this file touches index 18.
        ''' </summary>
        Private Sub ApplyResultHandler18(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(18) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(18), level) Then
                _columnValidationLevels(18) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel18)))
                OnPropertyChanged("IsColValid18")
            End If
            If _columnValidationMessages(18) <> message Then
                _columnValidationMessages(18) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage18)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel19 As ValidationLevel
            Get
                If _columnValidationTask(19) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(19).HasValue Then
                    ' The value returned by the request is used only as a marker. The getter never
                    ' inspects it beyond the IsNot Nothing test.
                    _columnValidationTask(19) = RequestUpdateValidation(19, AddressOf ApplyResultHandler19)
                    Return Nothing
                Else
                    Return _columnValidationLevels(19).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Order matters here. The level is written before ColumnValidationLevel19 is raised, and
        ''' the message before ColumnValidationMessage19, so each notification reports state that is
        ''' already in place.
        ''' </summary>
        Private Sub ApplyResultHandler19(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(19) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(19), level) Then
                _columnValidationLevels(19) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel19)))
                OnPropertyChanged("IsColValid19")
            End If
            If _columnValidationMessages(19) <> message Then
                _columnValidationMessages(19) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage19)))
            End If
        End Sub
        ''' <summary>
        ''' Column 20 level. Index 20 in the arrays is paired with ApplyResultHandler20, and the two
        ''' must stay matched.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel20 As ValidationLevel
            Get
                If _columnValidationTask(20) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(20).HasValue Then
                    _columnValidationTask(20) = RequestUpdateValidation(20, AddressOf ApplyResultHandler20)
                    Return Nothing
                Else
                    Return _columnValidationLevels(20).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler20(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(20) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(20), level) Then
                _columnValidationLevels(20) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel20)))
                ' The literal "IsColValid20" is not tied to a member by the compiler the way
                ' NameOf is. Renaming the property under that name would leave this notification
                ' raising the old name.
                OnPropertyChanged("IsColValid20")
            End If
            If _columnValidationMessages(20) <> message Then
                _columnValidationMessages(20) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage20)))
            End If
        End Sub
        ''' <summary>
        ''' Each read of the column 21 getter reports either the default or the cached level. A
        ''' validation request starts at most once while the slot is empty and unmarked.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel21 As ValidationLevel
            Get
                If _columnValidationTask(21) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(21).HasValue Then
                    _columnValidationTask(21) = RequestUpdateValidation(21, AddressOf ApplyResultHandler21)
                    Return Nothing
                Else
                    Return _columnValidationLevels(21).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' There is one handler per column because each delegate must carry its own index. The body
        ''' differs from its neighbours only in the number 21 and the names it raises.
        ''' </summary>
        Private Sub ApplyResultHandler21(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(21) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(21), level) Then
                _columnValidationLevels(21) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel21)))
                OnPropertyChanged("IsColValid21")
            End If
            If _columnValidationMessages(21) <> message Then
                _columnValidationMessages(21) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage21)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel22 As ValidationLevel
            Get
                ' A non-Nothing task marker for column 22 short-circuits both of the other
                ' branches.
                If _columnValidationTask(22) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(22).HasValue Then
                    _columnValidationTask(22) = RequestUpdateValidation(22, AddressOf ApplyResultHandler22)
                    Return Nothing
                Else
                    Return _columnValidationLevels(22).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Example for column 22: the first result (L, Nothing) arrives while the level slot is
        ''' empty. L is stored and the level pair is raised. If the message slot also holds Nothing,
        ''' the two compare equal and no message notification fires.
        ''' </summary>
        Private Sub ApplyResultHandler22(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(22) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(22), level) Then
                _columnValidationLevels(22) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel22)))
                OnPropertyChanged("IsColValid22")
            End If
            If _columnValidationMessages(22) <> message Then
                _columnValidationMessages(22) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage22)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel23 As ValidationLevel
            Get
                If _columnValidationTask(23) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(23).HasValue Then
                    ' Requests validation for index 23 with its own handler. Passing a mismatched
                    ' index and handler would store one column's result under another column.
                    _columnValidationTask(23) = RequestUpdateValidation(23, AddressOf ApplyResultHandler23)
                    Return Nothing
                Else
                    Return _columnValidationLevels(23).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler23(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(23) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(23), level) Then
                _columnValidationLevels(23) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel23)))
                ' Raised after ColumnValidationLevel23 and after the store, so both
                ' level-dependent names see the newly stored level.
                OnPropertyChanged("IsColValid23")
            End If
            If _columnValidationMessages(23) <> message Then
                _columnValidationMessages(23) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage23)))
            End If
        End Sub
        ''' <summary>
        ''' Column 24 level, requested on first read and cached afterwards.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel24 As ValidationLevel
            Get
                If _columnValidationTask(24) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(24).HasValue Then
                    _columnValidationTask(24) = RequestUpdateValidation(24, AddressOf ApplyResultHandler24)
                    Return Nothing
                Else
                    Return _columnValidationLevels(24).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' A Nothing message needs no special casing in this handler, because VB's &lt;&gt; on
        ''' strings accepts Nothing on either side.
        ''' </summary>
        Private Sub ApplyResultHandler24(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(24) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(24), level) Then
                _columnValidationLevels(24) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel24)))
                OnPropertyChanged("IsColValid24")
            End If
            If _columnValidationMessages(24) <> message Then
                _columnValidationMessages(24) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage24)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel25 As ValidationLevel
            Get
                If _columnValidationTask(25) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(25).HasValue Then
                    _columnValidationTask(25) = RequestUpdateValidation(25, AddressOf ApplyResultHandler25)
                    Return Nothing
                Else
                    ' This cached branch is reached only after ApplyResultHandler25 has run at
                    ' least once and cleared the task marker.
                    Return _columnValidationLevels(25).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Level and message are compared and announced separately, so one result can refresh
        ''' either of the column 25 bindings, both, or neither.
        ''' </summary>
        Private Sub ApplyResultHandler25(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(25) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(25), level) Then
                _columnValidationLevels(25) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel25)))
                OnPropertyChanged("IsColValid25")
            End If
            If _columnValidationMessages(25) <> message Then
                _columnValidationMessages(25) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage25)))
            End If
        End Sub
        ''' <summary>
        ''' Column 26 getter, following the pending, request, cached sequence.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel26 As ValidationLevel
            Get
                If _columnValidationTask(26) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(26).HasValue Then
                    _columnValidationTask(26) = RequestUpdateValidation(26, AddressOf ApplyResultHandler26)
                    Return Nothing
                Else
                    Return _columnValidationLevels(26).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler26(ByVal level As ValidationLevel, ByVal message As String)
            ' Cleared unconditionally, so the next read of ColumnValidationLevel26 takes the
            ' cached branch once a level exists.
            _columnValidationTask(26) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(26), level) Then
                _columnValidationLevels(26) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel26)))
                OnPropertyChanged("IsColValid26")
            End If
            If _columnValidationMessages(26) <> message Then
                _columnValidationMessages(26) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage26)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel27 As ValidationLevel
            Get
                If _columnValidationTask(27) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(27).HasValue Then
                    ' The request marker for column 27 is stored in the same statement that starts
                    ' the request, so the getter's next read finds it.
                    _columnValidationTask(27) = RequestUpdateValidation(27, AddressOf ApplyResultHandler27)
                    Return Nothing
                Else
                    Return _columnValidationLevels(27).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' All the state this column 27 handler changes lives in the shared arrays at index 27.
        ''' Listeners learn of it only through the PropertyChanged calls below.
        ''' </summary>
        Private Sub ApplyResultHandler27(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(27) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(27), level) Then
                _columnValidationLevels(27) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel27)))
                OnPropertyChanged("IsColValid27")
            End If
            If _columnValidationMessages(27) <> message Then
                _columnValidationMessages(27) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage27)))
            End If
        End Sub
        ''' <summary>
        ''' Column 28 lazily requested validation level.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel28 As ValidationLevel
            Get
                If _columnValidationTask(28) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(28).HasValue Then
                    _columnValidationTask(28) = RequestUpdateValidation(28, AddressOf ApplyResultHandler28)
                    Return Nothing
                Else
                    Return _columnValidationLevels(28).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler28(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(28) = Nothing
            ' An empty slot 28 never equals the incoming level, so this block always runs on the
            ' first result for this column.
            If Not Nullable.Equals(_columnValidationLevels(28), level) Then
                _columnValidationLevels(28) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel28)))
                OnPropertyChanged("IsColValid28")
            End If
            If _columnValidationMessages(28) <> message Then
                _columnValidationMessages(28) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage28)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel29 As ValidationLevel
            Get
                If _columnValidationTask(29) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(29).HasValue Then
                    ' Starts validation for column 29 on the first read that finds neither a task
                    ' nor a cached level.
                    _columnValidationTask(29) = RequestUpdateValidation(29, AddressOf ApplyResultHandler29)
                    Return Nothing
                Else
                    Return _columnValidationLevels(29).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler29(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(29) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(29), level) Then
                _columnValidationLevels(29) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel29)))
                OnPropertyChanged("IsColValid29")
            End If
            ' The message for column 29 is replaced and announced only when the text differs from
            ' the cached one.
            If _columnValidationMessages(29) <> message Then
                _columnValidationMessages(29) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage29)))
            End If
        End Sub
        ''' <summary>
        ''' The pending and default branches of this getter return the same value and differ only in
        ''' whether a request is started.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel30 As ValidationLevel
            Get
                If _columnValidationTask(30) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(30).HasValue Then
                    _columnValidationTask(30) = RequestUpdateValidation(30, AddressOf ApplyResultHandler30)
                    Return Nothing
                Else
                    Return _columnValidationLevels(30).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler30(ByVal level As ValidationLevel, ByVal message As String)
            ' Ends the pending state for column 30 before any listener runs.
            _columnValidationTask(30) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(30), level) Then
                _columnValidationLevels(30) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel30)))
                OnPropertyChanged("IsColValid30")
            End If
            If _columnValidationMessages(30) <> message Then
                _columnValidationMessages(30) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage30)))
            End If
        End Sub
        ''' <summary>
        ''' Column 31 validation level, cached per presenter instance in the shared arrays at index
        ''' 31.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel31 As ValidationLevel
            Get
                If _columnValidationTask(31) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(31).HasValue Then
                    _columnValidationTask(31) = RequestUpdateValidation(31, AddressOf ApplyResultHandler31)
                    Return Nothing
                Else
                    Return _columnValidationLevels(31).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler31(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(31) = Nothing
            ' Stores the column 31 level and raises its two level names only when the level
            ' differs from what is cached.
            If Not Nullable.Equals(_columnValidationLevels(31), level) Then
                _columnValidationLevels(31) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel31)))
                OnPropertyChanged("IsColValid31")
            End If
            If _columnValidationMessages(31) <> message Then
                _columnValidationMessages(31) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage31)))
            End If
        End Sub
        Public ReadOnly Property ColumnValidationLevel32 As ValidationLevel
            Get
                If _columnValidationTask(32) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(32).HasValue Then
                    ' Requests validation for column 32 and keeps the returned marker to block
                    ' duplicate requests.
                    _columnValidationTask(32) = RequestUpdateValidation(32, AddressOf ApplyResultHandler32)
                    Return Nothing
                Else
                    Return _columnValidationLevels(32).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Handler for column 32, which clears the marker and then compares, applied to index 32.
        ''' </summary>
        Private Sub ApplyResultHandler32(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(32) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(32), level) Then
                _columnValidationLevels(32) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel32)))
                OnPropertyChanged("IsColValid32")
            End If
            If _columnValidationMessages(32) <> message Then
                _columnValidationMessages(32) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage32)))
            End If
        End Sub
        ''' <summary>
        ''' Column 33 lazily requested level.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel33 As ValidationLevel
            Get
                If _columnValidationTask(33) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(33).HasValue Then
                    _columnValidationTask(33) = RequestUpdateValidation(33, AddressOf ApplyResultHandler33)
                    Return Nothing
                Else
                    Return _columnValidationLevels(33).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler33(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(33) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(33), level) Then
                _columnValidationLevels(33) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel33)))
                OnPropertyChanged("IsColValid33")
            End If
            ' The column 33 message is compared separately from the level.
            If _columnValidationMessages(33) <> message Then
                _columnValidationMessages(33) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage33)))
            End If
        End Sub
        ''' <summary>
        ''' Returns the default until ApplyResultHandler34 has stored a level for column 34.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel34 As ValidationLevel
            Get
                If _columnValidationTask(34) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(34).HasValue Then
                    _columnValidationTask(34) = RequestUpdateValidation(34, AddressOf ApplyResultHandler34)
                    Return Nothing
                Else
                    Return _columnValidationLevels(34).Value
                End If
            End Get
        End Property
        Private Sub ApplyResultHandler34(ByVal level As ValidationLevel, ByVal message As String)
            ' Clears the column 34 marker first, so re-reads during notification return the stored
            ' level.
            _columnValidationTask(34) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(34), level) Then
                _columnValidationLevels(34) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel34)))
                OnPropertyChanged("IsColValid34")
            End If
            If _columnValidationMessages(34) <> message Then
                _columnValidationMessages(34) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage34)))
            End If
        End Sub
        ''' <summary>
        ''' Column 35 is the highest index handled in this file. It follows the same pending,
        ''' request, cached protocol on index 35 of the shared arrays.
        ''' </summary>
        Public ReadOnly Property ColumnValidationLevel35 As ValidationLevel
            Get
                If _columnValidationTask(35) IsNot Nothing Then
                    Return Nothing
                ElseIf Not _columnValidationLevels(35).HasValue Then
                    _columnValidationTask(35) = RequestUpdateValidation(35, AddressOf ApplyResultHandler35)
                    Return Nothing
                Else
                    Return _columnValidationLevels(35).Value
                End If
            End Get
        End Property
        ''' <summary>
        ''' Handler for column 35, the last in the series. It clears its task marker, then stores
        ''' and announces level and message changes independently.
        ''' </summary>
        Private Sub ApplyResultHandler35(ByVal level As ValidationLevel, ByVal message As String)
            _columnValidationTask(35) = Nothing
            If Not Nullable.Equals(_columnValidationLevels(35), level) Then
                _columnValidationLevels(35) = level
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel35)))
                OnPropertyChanged("IsColValid35")
            End If
            If _columnValidationMessages(35) <> message Then
                _columnValidationMessages(35) = message
                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage35)))
            End If
        End Sub

#End Region

    End Class

End Namespace
