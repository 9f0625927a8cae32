' Exposes the validation result of each column of a table row as bindable properties, fetching
' each column's level and message lazily and raising change notifications when they arrive. Every
' getter uses three slots indexed by column number: a pending-request marker, a nullable cached
' level and a cached message. A read that finds nothing cached and no request pending calls
' RequestUpdateValidation with a callback, then returns a placeholder: OK for levels, Nothing for
' messages. The callback clears the marker, stores the new level and message only where they
' differ from the cache, and raises PropertyChanged so bindings read the property again and get
' the cached value. A request started from either getter of a column fills both that column's
' level and its message.
Imports System.Collections.Concurrent
Imports System.ComponentModel
Imports System.Reactive.Linq
Imports System.Reactive.Subjects
Imports SolbeLia.Library
Imports SolbeLia.Library.Controls

Namespace SolbeLia.ObveVik
Partial Public MustInherit Class TableViewItemPresenter
    Inherits PresenterBase

    ''' <summary>
    ''' Level of column 36: OK as a placeholder until a result for that column is cached, then the
    ''' cached level.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel36 As ValidationLevel
        Get
            ' A non-Nothing marker means a request for column 36 is already in flight. Returning
            ' the placeholder here keeps repeated reads, such as several bindings evaluating at
            ' once, from starting a second request.
            If _columnValidationTask(36) IsNot Nothing Then Return ValidationLevel.OK
            ' Only an empty cached level starts a request from this getter. A cached message alone
            ' does not count, because the message getters test their own slot.
            If Not _columnValidationLevels(36).HasValue Then
                ' The value RequestUpdateValidation returns becomes the pending marker, and the
                ' callback clears it. The callback therefore has to run after this assignment has
                ' finished; if it ran synchronously inside the call, this assignment would store
                ' the marker again after the callback had cleared it.
                _columnValidationTask(36) = RequestUpdateValidation(36, Sub(level, message)
                                                                            ' The marker is cleared before any event is raised.
                                                                            ' PropertyChanged handlers read the property again,
                                                                            ' and with the marker still set they would get the
                                                                            ' OK placeholder instead of the level just
                                                                            ' delivered.
                                                                            _columnValidationTask(36) = Nothing
                                                                            ' Nullable.Equals treats an empty cache as unequal
                                                                            ' to any level, so the first result is always stored
                                                                            ' and announced. Example: the cache is empty and OK
                                                                            ' arrives; the comparison is False, the slot becomes
                                                                            ' OK and both notifications fire, even though
                                                                            ' readers already saw OK as the placeholder.
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(36), level) Then
                                                                                _columnValidationLevels(36) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel36)))
                                                                                ' IsColValid36 is named by a string literal, not by
                                                                                ' NameOf, so renaming that property does not update
                                                                                ' this name. It is raised only together with a
                                                                                ' change of the level.
                                                                                OnPropertyChanged("IsColValid36")
                                                                            End If
                                                                            ' VB's string <> treats Nothing and an empty string
                                                                            ' as equal. An empty message arriving over a Nothing
                                                                            ' slot therefore counts as unchanged: nothing is
                                                                            ' stored and no event fires.
                                                                            If _columnValidationMessages(36) <> message Then
                                                                                _columnValidationMessages(36) = message
                                                                                ' The message is announced here even though the
                                                                                ' level getter started the request. A bound message
                                                                                ' display therefore picks up text that arrives
                                                                                ' through this callback.
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage36)))
                                                                            End If
                                                                        End Sub)
            Else
                ' Once a level is cached, this getter returns it directly and starts no further
                ' request.
                Return _columnValidationLevels(36).Value
            End If
            ' Reached only right after a request was started. The caller gets OK until the
            ' callback announces the real level.
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 37. Index 37 appears in the marker, level and message slots, in the argument
    ''' to RequestUpdateValidation and in the notified property names. All of these must agree when
    ''' this block is copied or edited, or results land in another column's slots.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel37 As ValidationLevel
        Get
            If _columnValidationTask(37) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(37).HasValue Then
                ' Trace for column 37: the first read finds both the marker and the level empty,
                ' starts the request and returns OK. A second read before the callback stops at
                ' the marker check and also returns OK without a new request.
                _columnValidationTask(37) = RequestUpdateValidation(37, Sub(level, message)
                                                                            _columnValidationTask(37) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(37), level) Then
                                                                                _columnValidationLevels(37) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel37)))
                                                                                OnPropertyChanged("IsColValid37")
                                                                            End If
                                                                            ' The level and the message are compared
                                                                            ' independently, so one callback can announce only
                                                                            ' the message, only the level, both, or neither.
                                                                            If _columnValidationMessages(37) <> message Then
                                                                                _columnValidationMessages(37) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage37)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(37).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 38. A read before the first request and a read while a request is pending
    ''' both return OK, so this value alone cannot tell "not yet validated" from "validated as OK".
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel38 As ValidationLevel
        Get
            If _columnValidationTask(38) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(38).HasValue Then
                _columnValidationTask(38) = RequestUpdateValidation(38, Sub(level, message)
                                                                            ' The marker is cleared whatever the result, so even
                                                                            ' a callback that changes nothing lets the next read
                                                                            ' get past the pending check.
                                                                            _columnValidationTask(38) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(38), level) Then
                                                                                _columnValidationLevels(38) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel38)))
                                                                                OnPropertyChanged("IsColValid38")
                                                                            End If
                                                                            ' String comparison with <> follows the project's
                                                                            ' Option Compare setting. Under Text, a message that
                                                                            ' differs only in letter case counts as unchanged
                                                                            ' and is neither stored nor announced.
                                                                            If _columnValidationMessages(38) <> message Then
                                                                                _columnValidationMessages(38) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage38)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(38).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 39. After a callback has stored a level, HasValue is True and later reads
    ''' return that level with no request.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel39 As ValidationLevel
        Get
            If _columnValidationTask(39) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(39).HasValue Then
                _columnValidationTask(39) = RequestUpdateValidation(39, Sub(level, message)
                                                                            _columnValidationTask(39) = Nothing
                                                                            ' Example for column 39: the cached level is OK and
                                                                            ' a callback delivers OK again. Nullable.Equals
                                                                            ' returns True, nothing is stored, and neither
                                                                            ' ColumnValidationLevel39 nor IsColValid39 is
                                                                            ' announced.
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(39), level) Then
                                                                                _columnValidationLevels(39) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel39)))
                                                                                OnPropertyChanged("IsColValid39")
                                                                            End If
                                                                            If _columnValidationMessages(39) <> message Then
                                                                                _columnValidationMessages(39) = message
                                                                                ' A message notification can fire with no level
                                                                                ' notification, for example when a column keeps its
                                                                                ' level but gets new text.
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage39)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(39).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 40.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel40 As ValidationLevel
        Get
            ' The marker check comes before the cache check. While a request for column 40 is
            ' pending, for example one started by the message getter because the message slot was
            ' Nothing, this getter returns OK even if an older level is cached.
            If _columnValidationTask(40) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(40).HasValue Then
                _columnValidationTask(40) = RequestUpdateValidation(40, Sub(level, message)
                                                                            _columnValidationTask(40) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(40), level) Then
                                                                                _columnValidationLevels(40) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel40)))
                                                                                ' IsColValid40 is announced only when the level slot
                                                                                ' changes, never on a message-only change.
                                                                                OnPropertyChanged("IsColValid40")
                                                                            End If
                                                                            If _columnValidationMessages(40) <> message Then
                                                                                _columnValidationMessages(40) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage40)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(40).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 41.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel41 As ValidationLevel
        Get
            If _columnValidationTask(41) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(41).HasValue Then
                ' The callback is a closure over this instance. It refers to column 41 by the
                ' literal 41, not through a captured loop variable, so it writes only its own
                ' column's slots whenever it runs.
                _columnValidationTask(41) = RequestUpdateValidation(41, Sub(level, message)
                                                                            _columnValidationTask(41) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(41), level) Then
                                                                                _columnValidationLevels(41) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel41)))
                                                                                OnPropertyChanged("IsColValid41")
                                                                            End If
                                                                            ' The comparison runs against whatever the message
                                                                            ' slot holds when the callback runs, not when the
                                                                            ' request started, so a message stored meanwhile by
                                                                            ' another callback for column 41 is the baseline.
                                                                            If _columnValidationMessages(41) <> message Then
                                                                                _columnValidationMessages(41) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage41)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(41).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 42.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel42 As ValidationLevel
        Get
            If _columnValidationTask(42) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(42).HasValue Then
                ' RequestUpdateValidation receives the column number and a callback taking a level
                ' and a message. The slot writes and PropertyChanged events below happen on
                ' whatever thread that method runs the callback on.
                _columnValidationTask(42) = RequestUpdateValidation(42, Sub(level, message)
                                                                            _columnValidationTask(42) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(42), level) Then
                                                                                _columnValidationLevels(42) = level
                                                                                ' The level notification uses the
                                                                                ' PropertyChangedEventArgs overload of
                                                                                ' OnPropertyChanged, while the IsColValid name on
                                                                                ' the next line goes through the string overload.
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel42)))
                                                                                OnPropertyChanged("IsColValid42")
                                                                            End If
                                                                            If _columnValidationMessages(42) <> message Then
                                                                                _columnValidationMessages(42) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage42)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(42).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 43.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel43 As ValidationLevel
        Get
            If _columnValidationTask(43) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(43).HasValue Then
                ' Trace of a request started here: the callback gets level L and message "M". The
                ' level cache is empty, so L is stored and two notifications fire. The message
                ' slot is Nothing and differs from "M", so "M" is stored and
                ' ColumnValidationMessage43 is announced. A later message read returns "M" without
                ' a new request.
                _columnValidationTask(43) = RequestUpdateValidation(43, Sub(level, message)
                                                                            _columnValidationTask(43) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(43), level) Then
                                                                                _columnValidationLevels(43) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel43)))
                                                                                OnPropertyChanged("IsColValid43")
                                                                            End If
                                                                            If _columnValidationMessages(43) <> message Then
                                                                                _columnValidationMessages(43) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage43)))
                                                                            End If
                                                                        End Sub)
            Else
                ' Only the first read of an uncached column pays for a request. Every read after
                ' the callback returns from this line.
                Return _columnValidationLevels(43).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 44.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel44 As ValidationLevel
        Get
            ' Returning early means a pending request for column 44 is never replaced or restarted
            ' from this getter. The callback is the only place in this code that clears the
            ' marker.
            If _columnValidationTask(44) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(44).HasValue Then
                _columnValidationTask(44) = RequestUpdateValidation(44, Sub(level, message)
                                                                            _columnValidationTask(44) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(44), level) Then
                                                                                _columnValidationLevels(44) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel44)))
                                                                                ' Both the level and IsColValid44 are raised in the
                                                                                ' same branch, so a binding on either sees the
                                                                                ' change at the same moment.
                                                                                OnPropertyChanged("IsColValid44")
                                                                            End If
                                                                            If _columnValidationMessages(44) <> message Then
                                                                                _columnValidationMessages(44) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage44)))
                                                                            End If
                                                                        End Sub)
            Else
                ' The .Value access is reached only after HasValue was found True, so it cannot
                ' hit an empty nullable here.
                Return _columnValidationLevels(44).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 45.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel45 As ValidationLevel
        Get
            If _columnValidationTask(45) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(45).HasValue Then
                ' The request is started from inside a property getter. Reading
                ' ColumnValidationLevel45, even from a debugger or a binding refresh, can
                ' therefore start validation for column 45.
                _columnValidationTask(45) = RequestUpdateValidation(45, Sub(level, message)
                                                                            _columnValidationTask(45) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(45), level) Then
                                                                                _columnValidationLevels(45) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel45)))
                                                                                OnPropertyChanged("IsColValid45")
                                                                            End If
                                                                            ' Example for column 45: the slot holds "A" and "B"
                                                                            ' arrives; they differ, "B" is stored and the
                                                                            ' message notification fires. If "A" arrives again,
                                                                            ' nothing changes.
                                                                            If _columnValidationMessages(45) <> message Then
                                                                                _columnValidationMessages(45) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage45)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(45).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 46.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel46 As ValidationLevel
        Get
            If _columnValidationTask(46) IsNot Nothing Then Return ValidationLevel.OK
            ' HasValue is False both before any result and whenever the slot has been set back to
            ' Nothing. In either case the next read starts a new request for column 46.
            If Not _columnValidationLevels(46).HasValue Then
                _columnValidationTask(46) = RequestUpdateValidation(46, Sub(level, message)
                                                                            _columnValidationTask(46) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(46), level) Then
                                                                                _columnValidationLevels(46) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel46)))
                                                                                ' The literal "IsColValid46" must match the real
                                                                                ' property name exactly, or handlers listening for
                                                                                ' that name miss the change.
                                                                                OnPropertyChanged("IsColValid46")
                                                                            End If
                                                                            If _columnValidationMessages(46) <> message Then
                                                                                _columnValidationMessages(46) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage46)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(46).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 47.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel47 As ValidationLevel
        Get
            If _columnValidationTask(47) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(47).HasValue Then
                ' The value stored in the marker slot is used only to test for Nothing here. The
                ' callback discards it by setting Nothing rather than reading it.
                _columnValidationTask(47) = RequestUpdateValidation(47, Sub(level, message)
                                                                            _columnValidationTask(47) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(47), level) Then
                                                                                _columnValidationLevels(47) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel47)))
                                                                                OnPropertyChanged("IsColValid47")
                                                                            End If
                                                                            ' A Nothing message arriving over cached text does
                                                                            ' count as a change, since the text is not empty.
                                                                            ' The slot becomes Nothing and the next message read
                                                                            ' starts a new request.
                                                                            If _columnValidationMessages(47) <> message Then
                                                                                _columnValidationMessages(47) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage47)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(47).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 48.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel48 As ValidationLevel
        Get
            If _columnValidationTask(48) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(48).HasValue Then
                ' The callback updates both the level and message slots of column 48, so a single
                ' request satisfies both getters of that column.
                _columnValidationTask(48) = RequestUpdateValidation(48, Sub(level, message)
                                                                            _columnValidationTask(48) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(48), level) Then
                                                                                _columnValidationLevels(48) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel48)))
                                                                                OnPropertyChanged("IsColValid48")
                                                                            End If
                                                                            If _columnValidationMessages(48) <> message Then
                                                                                _columnValidationMessages(48) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage48)))
                                                                            End If
                                                                        End Sub)
            Else
                Return _columnValidationLevels(48).Value
            End If
            ' Falling through to this line after starting the request gives the same OK as the
            ' pending branch, so a caller sees no difference between the two.
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Level of column 49.
    ''' </summary>
    Public ReadOnly Property ColumnValidationLevel49 As ValidationLevel
        Get
            If _columnValidationTask(49) IsNot Nothing Then Return ValidationLevel.OK
            If Not _columnValidationLevels(49).HasValue Then
                ' The request for column 49 is started at most once per empty-cache period. The
                ' marker blocks further starts from this getter until the callback clears it.
                _columnValidationTask(49) = RequestUpdateValidation(49, Sub(level, message)
                                                                            _columnValidationTask(49) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(49), level) Then
                                                                                _columnValidationLevels(49) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel49)))
                                                                                OnPropertyChanged("IsColValid49")
                                                                            End If
                                                                            ' The message slot is compared and written even when
                                                                            ' the level did not change, so a message update
                                                                            ' never depends on the level branch.
                                                                            If _columnValidationMessages(49) <> message Then
                                                                                _columnValidationMessages(49) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage49)))
                                                                            End If
                                                                        End Sub)
            Else
                ' Returns the level most recently stored by a callback for column 49.
                Return _columnValidationLevels(49).Value
            End If
            Return ValidationLevel.OK
        End Get
    End Property

    ''' <summary>
    ''' Validation message of column 0: Nothing while a request is pending or before any text is
    ''' cached, otherwise the cached text.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage0 As String
        Get
            ' Same pending check as the level getters, with Nothing as the placeholder. A bound
            ' display shows no message while column 0 is being validated.
            If _columnValidationTask(0) IsNot Nothing Then Return Nothing
            ' The trigger here is an empty message slot, not an empty level. A column whose level
            ' an earlier callback cached still starts a request from this getter if its message
            ' slot is Nothing.
            If _columnValidationMessages(0) Is Nothing Then
                ' The callback is written like the level getters' callbacks. Whichever getter of
                ' column 0 is read first, a single callback fills both slots and announces each
                ' one that changed.
                _columnValidationTask(0) = RequestUpdateValidation(0, Sub(level, message)
                                                                          _columnValidationTask(0) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(0), level) Then
                                                                              _columnValidationLevels(0) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel0)))
                                                                              OnPropertyChanged("IsColValid0")
                                                                          End If
                                                                          ' A Nothing or empty message arriving over a Nothing
                                                                          ' slot counts as unchanged. The slot stays Nothing,
                                                                          ' and the next read of this property starts another
                                                                          ' request.
                                                                          If _columnValidationMessages(0) <> message Then
                                                                              _columnValidationMessages(0) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage0)))
                                                                          End If
                                                                      End Sub)
            End If
            ' After starting a request this returns the still-empty slot, that is Nothing. The
            ' real text reaches bindings through the ColumnValidationMessage0 notification.
            Return _columnValidationMessages(0)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 1.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage1 As String
        Get
            ' A pending request for column 1, whichever getter started it, makes this return
            ' Nothing even when text is already cached.
            If _columnValidationTask(1) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(1) Is Nothing Then
                _columnValidationTask(1) = RequestUpdateValidation(1, Sub(level, message)
                                                                          _columnValidationTask(1) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(1), level) Then
                                                                              _columnValidationLevels(1) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel1)))
                                                                              ' A request started by the message getter can still
                                                                              ' announce a level change, here for
                                                                              ' ColumnValidationLevel1 and IsColValid1.
                                                                              OnPropertyChanged("IsColValid1")
                                                                          End If
                                                                          If _columnValidationMessages(1) <> message Then
                                                                              _columnValidationMessages(1) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage1)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(1)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 2.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage2 As String
        Get
            If _columnValidationTask(2) IsNot Nothing Then Return Nothing
            ' Text stored by a callback keeps this branch from running again, so later reads go
            ' straight to the return below.
            If _columnValidationMessages(2) Is Nothing Then
                _columnValidationTask(2) = RequestUpdateValidation(2, Sub(level, message)
                                                                          _columnValidationTask(2) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(2), level) Then
                                                                              _columnValidationLevels(2) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel2)))
                                                                              OnPropertyChanged("IsColValid2")
                                                                          End If
                                                                          ' Example for column 2: the slot holds Nothing and
                                                                          ' "x" arrives. Nothing <> "x" is True, so "x" is
                                                                          ' stored and announced, and the next read returns
                                                                          ' "x".
                                                                          If _columnValidationMessages(2) <> message Then
                                                                              _columnValidationMessages(2) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage2)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(2)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 3.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage3 As String
        Get
            If _columnValidationTask(3) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(3) Is Nothing Then
                ' The argument 3 and every slot index in this callback must stay equal. A mismatch
                ' would validate one column and store the result under another.
                _columnValidationTask(3) = RequestUpdateValidation(3, Sub(level, message)
                                                                          _columnValidationTask(3) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(3), level) Then
                                                                              _columnValidationLevels(3) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel3)))
                                                                              OnPropertyChanged("IsColValid3")
                                                                          End If
                                                                          If _columnValidationMessages(3) <> message Then
                                                                              _columnValidationMessages(3) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage3)))
                                                                          End If
                                                                      End Sub)
            End If
            ' Returning the slot directly means a caller can get Nothing for two reasons: no text
            ' has arrived yet, or the last delivered text was Nothing.
            Return _columnValidationMessages(3)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 4.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage4 As String
        Get
            If _columnValidationTask(4) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(4) Is Nothing Then
                _columnValidationTask(4) = RequestUpdateValidation(4, Sub(level, message)
                                                                          ' Clearing the marker first lets handlers of the
                                                                          ' events below read the new text instead of the
                                                                          ' Nothing placeholder.
                                                                          _columnValidationTask(4) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(4), level) Then
                                                                              _columnValidationLevels(4) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel4)))
                                                                              OnPropertyChanged("IsColValid4")
                                                                          End If
                                                                          If _columnValidationMessages(4) <> message Then
                                                                              _columnValidationMessages(4) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage4)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(4)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 5.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage5 As String
        Get
            If _columnValidationTask(5) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(5) Is Nothing Then
                _columnValidationTask(5) = RequestUpdateValidation(5, Sub(level, message)
                                                                          _columnValidationTask(5) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(5), level) Then
                                                                              _columnValidationLevels(5) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel5)))
                                                                              ' The level notification is raised before the
                                                                              ' message notification. Handlers that read both
                                                                              ' properties during the first event already see the
                                                                              ' new message, since both slots are written before
                                                                              ' their own events fire only for the level; the
                                                                              ' message slot is still old at that point.
                                                                              OnPropertyChanged("IsColValid5")
                                                                          End If
                                                                          If _columnValidationMessages(5) <> message Then
                                                                              _columnValidationMessages(5) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage5)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(5)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 6.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage6 As String
        Get
            If _columnValidationTask(6) IsNot Nothing Then Return Nothing
            ' Checking Is Nothing rather than using <> makes an empty string count as cached text
            ' here, so an empty message stored in the slot starts no new request.
            If _columnValidationMessages(6) Is Nothing Then
                _columnValidationTask(6) = RequestUpdateValidation(6, Sub(level, message)
                                                                          _columnValidationTask(6) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(6), level) Then
                                                                              _columnValidationLevels(6) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel6)))
                                                                              OnPropertyChanged("IsColValid6")
                                                                          End If
                                                                          If _columnValidationMessages(6) <> message Then
                                                                              _columnValidationMessages(6) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage6)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(6)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 7.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage7 As String
        Get
            If _columnValidationTask(7) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(7) Is Nothing Then
                _columnValidationTask(7) = RequestUpdateValidation(7, Sub(level, message)
                                                                          _columnValidationTask(7) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(7), level) Then
                                                                              _columnValidationLevels(7) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel7)))
                                                                              OnPropertyChanged("IsColValid7")
                                                                          End If
                                                                          ' An empty string arriving over cached text is a
                                                                          ' real change under VB comparison. It is stored and
                                                                          ' announced, and afterwards this getter returns the
                                                                          ' empty string without a new request.
                                                                          If _columnValidationMessages(7) <> message Then
                                                                              _columnValidationMessages(7) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage7)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(7)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 8.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage8 As String
        Get
            ' As with the level getters, the placeholder is returned before the cache is looked
            ' at, so cached text for column 8 is hidden while any request for that column runs.
            If _columnValidationTask(8) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(8) Is Nothing Then
                _columnValidationTask(8) = RequestUpdateValidation(8, Sub(level, message)
                                                                          _columnValidationTask(8) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(8), level) Then
                                                                              _columnValidationLevels(8) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel8)))
                                                                              OnPropertyChanged("IsColValid8")
                                                                          End If
                                                                          If _columnValidationMessages(8) <> message Then
                                                                              _columnValidationMessages(8) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage8)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(8)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 9.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage9 As String
        Get
            If _columnValidationTask(9) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(9) Is Nothing Then
                _columnValidationTask(9) = RequestUpdateValidation(9, Sub(level, message)
                                                                          _columnValidationTask(9) = Nothing
                                                                          If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(9), level) Then
                                                                              ' Example: cached level for column 9 is empty and
                                                                              ' the callback delivers OK with text "t". Both slots
                                                                              ' change, so three notifications fire: level,
                                                                              ' IsColValid9 and message.
                                                                              _columnValidationLevels(9) = level
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel9)))
                                                                              OnPropertyChanged("IsColValid9")
                                                                          End If
                                                                          If _columnValidationMessages(9) <> message Then
                                                                              _columnValidationMessages(9) = message
                                                                              OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage9)))
                                                                          End If
                                                                      End Sub)
            End If
            Return _columnValidationMessages(9)
        End Get
    End Property

    ''' <summary>
    ''' Message of column 10.
    ''' </summary>
    Public ReadOnly Property ColumnValidationMessage10 As String
        Get
            If _columnValidationTask(10) IsNot Nothing Then Return Nothing
            If _columnValidationMessages(10) Is Nothing Then
                ' The two-digit index follows the same rule as every other column. The number
                ' passed to RequestUpdateValidation and the slot indices in the callback are all
                ' 10.
                _columnValidationTask(10) = RequestUpdateValidation(10, Sub(level, message)
                                                                            _columnValidationTask(10) = Nothing
                                                                            If Not Nullable.Equals(Of ValidationLevel)(_columnValidationLevels(10), level) Then
                                                                                _columnValidationLevels(10) = level
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationLevel10)))
                                                                                OnPropertyChanged("IsColValid10")
                                                                            End If
                                                                            If _columnValidationMessages(10) <> message Then
                                                                                _columnValidationMessages(10) = message
                                                                                OnPropertyChanged(New PropertyChangedEventArgs(NameOf(ColumnValidationMessage10)))
                                                                            End If
                                                                        End Sub)
            End If
            ' Returns the text most recently stored by a callback for column 10, or Nothing if
            ' none has been stored.
            Return _columnValidationMessages(10)
        End Get
    End Property

End Class
End Namespace
