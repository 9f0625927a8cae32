' Presenter classes, one for each log-entry kind. Each only forwards its entry to
' LogEntryPresenter's constructor. What sets them apart is the constructor's parameter type: each
' accepts a single entry class, so a presenter's runtime type identifies the kind of entry it
' wraps.
Namespace SolbeLia.Library.Application
	''' <summary>
	''' Unlike the other presenters here, its constructor takes the general LogEntry type rather
	''' than one specific entry class.
	''' </summary>
	Public Class GenericLogEntryPresenter
		Inherits LogEntryPresenter
        Public Sub New(ByVal e As LogEntry)
            MyBase.new(e)
		End Sub
	End Class

	Public Class CategoryLogEntryPresenter
		Inherits LogEntryPresenter
        Public Sub New(ByVal e As CategoryEntry)
            MyBase.new(e)
		End Sub
	End Class

	Public Class InfoLogEntryPresenter
		Inherits LogEntryPresenter
		Public Sub New(ByVal e As InfoLogEntry)
            MyBase.new(e)
        End Sub
	End Class

	Public Class WarningLogEntryPresenter
		Inherits LogEntryPresenter
		Public Sub New(ByVal e As WarningLogEntry)
            MyBase.new(e)
        End Sub
	End Class

	Public Class ErrorLogEntryPresenter
		Inherits LogEntryPresenter
		Public Sub New(ByVal e As ErrorLogEntry)
            MyBase.new(e)
        End Sub
	End Class

	Public Class ExceptionEntryPresenter
		Inherits LogEntryPresenter
        Public Sub New(ByVal e As ExceptionEntry)
            MyBase.new(e)
		End Sub
	End Class

	Public Class CriticalLogEntryPresenter
		Inherits LogEntryPresenter
		Public Sub New(ByVal e As CriticalLogEntry)
            MyBase.new(e)
        End Sub
	End Class
End Namespace
