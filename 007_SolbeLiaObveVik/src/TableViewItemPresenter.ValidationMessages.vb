' Exposes validation messages for columns 11 through 36 as bindable properties that are computed
' lazily and then cached. Each getter shares three parallel arrays, indexed by column number: a
' pending-request slot, the cached message and the cached level. When a column has no cached
' message, the first read starts a request through RequestUpdateValidation and keeps the returned
' value as a pending marker. The callback later clears the marker, stores any changed level and
' message, and raises PropertyChanged for that column's level, IsColValid and message names. Reads
' made while a request is pending return Nothing, so re-reads during the wait start no second
' request.
Option Explicit On
Option Infer Off
Option Strict On

Imports System.ComponentModel
Imports System.Reactive.Linq
Imports SolbeLia.ObveVik
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

	Partial Public MustInherit Class TableViewItemPresenter
		Inherits PresenterBase


#Region "Column Validation Messages"

		''' <summary>
		''' Reads the column 11 message. A typical sequence runs: the first read returns Nothing and
		''' starts a request; the callback stores a message and raises ColumnValidationMessage11;
		''' the binding re-reads and gets the stored text.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage11() As String
			Get
				' A non-Nothing task slot means a request for this column is in flight. Returning
				' early stops re-reads during the wait from issuing a second
				' RequestUpdateValidation call.
				If _columnValidationTask(11) IsNot Nothing Then
					Return Nothing
				End If

				' A Nothing message slot is the only trigger for a request. Once a message is
				' stored, reads return it without revalidating until the slot is set back to
				' Nothing.
				If _columnValidationMessages(11) Is Nothing Then
					_columnValidationTask(11) =
						RequestUpdateValidation(11,
											Sub(level, message)
												' The pending slot is cleared before any
												' notification. A listener that re-reads
												' ColumnValidationMessage11 inside its
												' PropertyChanged handler then passes the first
												' check and sees the new message instead of Nothing.
												_columnValidationTask(11) = Nothing
												' Nullable.Equals is true only when both sides are
												' empty or both hold equal values. For example, with
												' the stored level empty, any received level
												' compares unequal, so the level is stored and two
												' notifications are raised.
												If Not Nullable.Equals(_columnValidationLevels(11), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(11) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel11"))
													Me.OnPropertyChanged("IsColValid11")
												End If
												' VB string comparison treats Nothing and an empty
												' string as equal. An empty message therefore leaves
												' the slot at Nothing, raises no notification, and
												' the next read starts a new request.
												If _columnValidationMessages(11) <> message Then
													_columnValidationMessages(11) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage11"))
												End If
											End Sub)
				End If

				' This returns the stored text, or Nothing if the callback has not yet run when
				' RequestUpdateValidation returns.
				Return _columnValidationMessages(11)
			End Get
		End Property

		''' <summary>
		''' Follows the same pattern as column 11, bound to index 12 of each array. The property
		''' names raised by the callback must stay in step with that index, or the view would
		''' refresh the wrong column.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage12() As String
			Get
				If _columnValidationTask(12) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(12) Is Nothing Then
					' The value returned by RequestUpdateValidation serves only as a pending
					' marker. This getter uses it for nothing but the Nothing check.
					_columnValidationTask(12) =
						RequestUpdateValidation(12,
											Sub(level, message)
												_columnValidationTask(12) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(12), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(12) = level
													' ColumnValidationLevel12 and IsColValid12 are
													' raised only inside this branch. A repeated result
													' with the same level refreshes at most the message.
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel12"))
													Me.OnPropertyChanged("IsColValid12")
												End If
												If _columnValidationMessages(12) <> message Then
													_columnValidationMessages(12) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage12"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(12)
			End Get
		End Property

		''' <summary>
		''' A read of column 13 returns Nothing while a request is pending, Nothing right after it
		''' starts one, or the cached text once a result has arrived.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage13() As String
			Get
				If _columnValidationTask(13) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(13) Is Nothing Then
					_columnValidationTask(13) =
						RequestUpdateValidation(13,
											Sub(level, message)
												_columnValidationTask(13) = Nothing
												' For example, a stored level A followed by a
												' received level A compares equal and raises no
												' level events. Stored A followed by received B
												' stores B and raises two events.
												If Not Nullable.Equals(_columnValidationLevels(13), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(13) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel13"))
													Me.OnPropertyChanged("IsColValid13")
												End If
												' Level and message are compared separately, so one
												' result can raise none, one, two or all three
												' notifications. A new message with the same level
												' raises only ColumnValidationMessage13.
												If _columnValidationMessages(13) <> message Then
													_columnValidationMessages(13) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage13"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(13)
			End Get
		End Property

		''' <summary>
		''' The pending, message and level slots at index 14 hold all the state that this getter and
		''' its callback share.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage14() As String
			Get
				If _columnValidationTask(14) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(14) Is Nothing Then
					_columnValidationTask(14) =
						RequestUpdateValidation(14,
											Sub(level, message)
												' The lambda captures Me and indexes the arrays when
												' it runs, so it writes to whatever arrays the
												' instance holds when the result arrives.
												_columnValidationTask(14) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(14), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(14) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel14"))
													Me.OnPropertyChanged("IsColValid14")
												End If
												' Assignment happens only on change, which keeps the
												' cache and the events in step: if no event is
												' raised, the slot was not written.
												If _columnValidationMessages(14) <> message Then
													_columnValidationMessages(14) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage14"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(14)
			End Get
		End Property

		Public ReadOnly Property ColumnValidationMessage15() As String
			Get
				' While the marker is set, the getter does not look at the message slot at all. It
				' answers Nothing even if the slot holds text.
				If _columnValidationTask(15) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(15) Is Nothing Then
					_columnValidationTask(15) =
						RequestUpdateValidation(15,
											Sub(level, message)
												' Clearing the marker reopens column 15 to new
												' requests, which start once the message slot is
												' Nothing on a later read.
												_columnValidationTask(15) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(15), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(15) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel15"))
													Me.OnPropertyChanged("IsColValid15")
												End If
												If _columnValidationMessages(15) <> message Then
													_columnValidationMessages(15) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage15"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(15)
			End Get
		End Property

		''' <summary>
		''' This is the column 16 message. Each column keeps its own marker, so requests for
		''' different columns can be pending at the same time.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage16() As String
			Get
				If _columnValidationTask(16) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(16) Is Nothing Then
					_columnValidationTask(16) =
						RequestUpdateValidation(16,
											Sub(level, message)
												_columnValidationTask(16) = Nothing
												' Wrapping level in a Nullable lets the comparison
												' handle an empty stored level without a separate
												' HasValue check.
												If Not Nullable.Equals(_columnValidationLevels(16), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(16) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel16"))
													Me.OnPropertyChanged("IsColValid16")
												End If
												If _columnValidationMessages(16) <> message Then
													_columnValidationMessages(16) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage16"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(16)
			End Get
		End Property

		''' <summary>
		''' A binding that reads column 17 before its result has arrived shows nothing until the
		''' message notification triggers a re-read.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage17() As String
			Get
				If _columnValidationTask(17) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(17) Is Nothing Then
					_columnValidationTask(17) =
						RequestUpdateValidation(17,
											Sub(level, message)
												_columnValidationTask(17) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(17), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(17) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel17"))
													Me.OnPropertyChanged("IsColValid17")
												End If
												' Notifications arrive in this order: level, then
												' IsColValid17, then message. A handler reacting to
												' the message therefore already finds the new level
												' stored.
												If _columnValidationMessages(17) <> message Then
													_columnValidationMessages(17) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage17"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(17)
			End Get
		End Property

		Public ReadOnly Property ColumnValidationMessage18() As String
			Get
				' While column 18 has a request in flight, reads return Nothing and start nothing,
				' whatever the other two slots hold.
				If _columnValidationTask(18) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(18) Is Nothing Then
					_columnValidationTask(18) =
						RequestUpdateValidation(18,
											Sub(level, message)
												_columnValidationTask(18) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(18), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(18) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel18"))
													' IsColValid18 is raised through the string overload
													' of OnPropertyChanged. It fires in exactly the
													' cases where ColumnValidationLevel18 does, and
													' never on a change to the message alone.
													Me.OnPropertyChanged("IsColValid18")
												End If
												If _columnValidationMessages(18) <> message Then
													_columnValidationMessages(18) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage18"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(18)
			End Get
		End Property

		Public ReadOnly Property ColumnValidationMessage19() As String
			Get
				If _columnValidationTask(19) IsNot Nothing Then
					Return Nothing
				End If

				' Once column 19 has a stored message, it never reaches RequestUpdateValidation
				' again. Repeated reads cost one request in total for as long as the cache holds.
				If _columnValidationMessages(19) Is Nothing Then
					_columnValidationTask(19) =
						RequestUpdateValidation(19,
											Sub(level, message)
												_columnValidationTask(19) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(19), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(19) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel19"))
													Me.OnPropertyChanged("IsColValid19")
												End If
												If _columnValidationMessages(19) <> message Then
													_columnValidationMessages(19) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage19"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(19)
			End Get
		End Property

		''' <summary>
		''' This is the column 20 message. The index 20 appears in every slot access and must match
		''' the notified names.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage20() As String
			Get
				If _columnValidationTask(20) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(20) Is Nothing Then
					_columnValidationTask(20) =
						RequestUpdateValidation(20,
											Sub(level, message)
												_columnValidationTask(20) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(20), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(20) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel20"))
													' This is raised only when the level differs from
													' the stored one.
													Me.OnPropertyChanged("IsColValid20")
												End If
												If _columnValidationMessages(20) <> message Then
													_columnValidationMessages(20) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage20"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(20)
			End Get
		End Property

		''' <summary>
		''' This is the column 21 message, computed and cached through the shared
		''' request-and-callback path.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage21() As String
			Get
				If _columnValidationTask(21) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(21) Is Nothing Then
					_columnValidationTask(21) =
						RequestUpdateValidation(21,
											Sub(level, message)
												_columnValidationTask(21) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(21), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(21) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel21"))
													Me.OnPropertyChanged("IsColValid21")
												End If
												' The message is compared after the level is stored,
												' so its notification always follows any level
												' notification.
												If _columnValidationMessages(21) <> message Then
													_columnValidationMessages(21) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage21"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(21)
			End Get
		End Property

		''' <summary>
		''' This is the column 22 message. The first read returns Nothing, and later reads return
		''' the cached text.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage22() As String
			Get
				If _columnValidationTask(22) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(22) Is Nothing Then
					_columnValidationTask(22) =
						RequestUpdateValidation(22,
											Sub(level, message)
												' Clearing the marker first matters because a
												' handler may read ColumnValidationMessage22 before
												' this callback finishes.
												_columnValidationTask(22) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(22), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(22) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel22"))
													Me.OnPropertyChanged("IsColValid22")
												End If
												If _columnValidationMessages(22) <> message Then
													_columnValidationMessages(22) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage22"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(22)
			End Get
		End Property

		''' <summary>
		''' This is the column 23 message, which shares no state with the other columns.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage23() As String
			Get
				If _columnValidationTask(23) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(23) Is Nothing Then
					_columnValidationTask(23) =
						RequestUpdateValidation(23,
											Sub(level, message)
												_columnValidationTask(23) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(23), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(23) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel23"))
													' IsColValid23 is notified together with the level,
													' for a change in the level only.
													Me.OnPropertyChanged("IsColValid23")
												End If
												If _columnValidationMessages(23) <> message Then
													_columnValidationMessages(23) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage23"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(23)
			End Get
		End Property

		''' <summary>
		''' This is the column 24 message. Reads are answered from the cache without a request once
		''' text is stored.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage24() As String
			Get
				If _columnValidationTask(24) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(24) Is Nothing Then
					_columnValidationTask(24) =
						RequestUpdateValidation(24,
											Sub(level, message)
												' Each callback clears only its own column's marker.
												' Other pending columns stay blocked until their own
												' results arrive.
												_columnValidationTask(24) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(24), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(24) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel24"))
													Me.OnPropertyChanged("IsColValid24")
												End If
												If _columnValidationMessages(24) <> message Then
													_columnValidationMessages(24) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage24"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(24)
			End Get
		End Property

		''' <summary>
		''' This is the column 25 message, following the same lazy request pattern.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage25() As String
			Get
				If _columnValidationTask(25) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(25) Is Nothing Then
					_columnValidationTask(25) =
						RequestUpdateValidation(25,
											Sub(level, message)
												_columnValidationTask(25) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(25), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(25) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel25"))
													Me.OnPropertyChanged("IsColValid25")
												End If
												' A result with the same message and the same level
												' changes nothing and raises no event.
												If _columnValidationMessages(25) <> message Then
													_columnValidationMessages(25) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage25"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(25)
			End Get
		End Property

		''' <summary>
		''' This is the column 26 message.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage26() As String
			Get
				If _columnValidationTask(26) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(26) Is Nothing Then
					_columnValidationTask(26) =
						RequestUpdateValidation(26,
											Sub(level, message)
												' The marker for index 26 is reset before any state
												' changes here.
												_columnValidationTask(26) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(26), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(26) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel26"))
													Me.OnPropertyChanged("IsColValid26")
												End If
												If _columnValidationMessages(26) <> message Then
													_columnValidationMessages(26) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage26"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(26)
			End Get
		End Property

		''' <summary>
		''' This is the column 27 message. The first read starts validation for index 27.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage27() As String
			Get
				If _columnValidationTask(27) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(27) Is Nothing Then
					_columnValidationTask(27) =
						RequestUpdateValidation(27,
											Sub(level, message)
												_columnValidationTask(27) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(27), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(27) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel27"))
													Me.OnPropertyChanged("IsColValid27")
												End If
												' Message text changes for column 27 are published
												' only through this branch.
												If _columnValidationMessages(27) <> message Then
													_columnValidationMessages(27) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage27"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(27)
			End Get
		End Property

		''' <summary>
		''' This is the column 28 message. A pending request makes reads return Nothing.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage28() As String
			Get
				If _columnValidationTask(28) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(28) Is Nothing Then
					_columnValidationTask(28) =
						RequestUpdateValidation(28,
											Sub(level, message)
												_columnValidationTask(28) = Nothing
												' An empty stored level always counts as a change,
												' so column 28's first result raises the level
												' events.
												If Not Nullable.Equals(_columnValidationLevels(28), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(28) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel28"))
													Me.OnPropertyChanged("IsColValid28")
												End If
												If _columnValidationMessages(28) <> message Then
													_columnValidationMessages(28) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage28"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(28)
			End Get
		End Property

		''' <summary>
		''' This is the column 29 message, following the same cache-or-request rules.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage29() As String
			Get
				If _columnValidationTask(29) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(29) Is Nothing Then
					_columnValidationTask(29) =
						RequestUpdateValidation(29,
											Sub(level, message)
												_columnValidationTask(29) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(29), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(29) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel29"))
													Me.OnPropertyChanged("IsColValid29")
												End If
												' Comparing before writing avoids raising
												' ColumnValidationMessage29 for a result that
												' repeats the stored text.
												If _columnValidationMessages(29) <> message Then
													_columnValidationMessages(29) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage29"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(29)
			End Get
		End Property

		''' <summary>
		''' This is the column 30 message, read from the cache at index 30.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage30() As String
			Get
				If _columnValidationTask(30) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(30) Is Nothing Then
					_columnValidationTask(30) =
						RequestUpdateValidation(30,
											Sub(level, message)
												' This reopens column 30 to later requests once its
												' message slot is reset.
												_columnValidationTask(30) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(30), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(30) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel30"))
													Me.OnPropertyChanged("IsColValid30")
												End If
												If _columnValidationMessages(30) <> message Then
													_columnValidationMessages(30) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage30"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(30)
			End Get
		End Property

		''' <summary>
		''' This is the column 31 message.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage31() As String
			Get
				If _columnValidationTask(31) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(31) Is Nothing Then
					_columnValidationTask(31) =
						RequestUpdateValidation(31,
											Sub(level, message)
												_columnValidationTask(31) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(31), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(31) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel31"))
													Me.OnPropertyChanged("IsColValid31")
												End If
												' This is written and notified only when the text
												' differs.
												If _columnValidationMessages(31) <> message Then
													_columnValidationMessages(31) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage31"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(31)
			End Get
		End Property

		''' <summary>
		''' This is the column 32 message. At most one request is pending for this column at a time.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage32() As String
			Get
				If _columnValidationTask(32) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(32) Is Nothing Then
					_columnValidationTask(32) =
						RequestUpdateValidation(32,
											Sub(level, message)
												_columnValidationTask(32) = Nothing
												' For example, a stored empty level followed by a
												' received level is unequal, so the level is stored
												' and two events are raised.
												If Not Nullable.Equals(_columnValidationLevels(32), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(32) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel32"))
													Me.OnPropertyChanged("IsColValid32")
												End If
												If _columnValidationMessages(32) <> message Then
													_columnValidationMessages(32) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage32"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(32)
			End Get
		End Property

		''' <summary>
		''' This is the column 33 message.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage33() As String
			Get
				If _columnValidationTask(33) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(33) Is Nothing Then
					_columnValidationTask(33) =
						RequestUpdateValidation(33,
											Sub(level, message)
												_columnValidationTask(33) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(33), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(33) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel33"))
													Me.OnPropertyChanged("IsColValid33")
												End If
												' A changed message with an unchanged level raises
												' only this notification.
												If _columnValidationMessages(33) <> message Then
													_columnValidationMessages(33) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage33"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(33)
			End Get
		End Property

		''' <summary>
		''' This is the column 34 message, lazily requested on the first read.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage34() As String
			Get
				If _columnValidationTask(34) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(34) Is Nothing Then
					_columnValidationTask(34) =
						RequestUpdateValidation(34,
											Sub(level, message)
												' Resetting the marker first keeps a re-read inside
												' a handler from seeing Nothing.
												_columnValidationTask(34) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(34), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(34) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel34"))
													Me.OnPropertyChanged("IsColValid34")
												End If
												If _columnValidationMessages(34) <> message Then
													_columnValidationMessages(34) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage34"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(34)
			End Get
		End Property

		''' <summary>
		''' This is the column 35 message.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage35() As String
			Get
				If _columnValidationTask(35) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(35) Is Nothing Then
					_columnValidationTask(35) =
						RequestUpdateValidation(35,
											Sub(level, message)
												_columnValidationTask(35) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(35), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(35) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel35"))
													' IsColValid35 follows the level change and is not
													' raised for a change in the message alone.
													Me.OnPropertyChanged("IsColValid35")
												End If
												If _columnValidationMessages(35) <> message Then
													_columnValidationMessages(35) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage35"))
												End If
											End Sub)
				End If

				Return _columnValidationMessages(35)
			End Get
		End Property

		''' <summary>
		''' This is the column 36 message, the highest index read here. Each of the three arrays
		''' needs at least 37 elements for index 36 to be valid.
		''' </summary>
		Public ReadOnly Property ColumnValidationMessage36() As String
			Get
				If _columnValidationTask(36) IsNot Nothing Then
					Return Nothing
				End If

				If _columnValidationMessages(36) Is Nothing Then
					_columnValidationTask(36) =
						RequestUpdateValidation(36,
											Sub(level, message)
												' This clears the index 36 marker before updating
												' the level and message slots.
												_columnValidationTask(36) = Nothing
												If Not Nullable.Equals(_columnValidationLevels(36), New Nullable(Of ValidationLevel)(level)) Then
													_columnValidationLevels(36) = level
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationLevel36"))
													Me.OnPropertyChanged("IsColValid36")
												End If
												' This is written only on a text difference. Under
												' VB comparison rules, an empty result leaves a
												' Nothing slot unchanged.
												If _columnValidationMessages(36) <> message Then
													_columnValidationMessages(36) = message
													OnPropertyChanged(New PropertyChangedEventArgs("ColumnValidationMessage36"))
												End If
											End Sub)
				End If

				' This returns the cached text, or Nothing when no result has been stored for
				' column 36.
				Return _columnValidationMessages(36)
			End Get
		End Property

#End Region ' Column Validation Messages


	End Class

End Namespace
