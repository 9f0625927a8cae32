Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Several messages of one row shown as one: how many there are of each level. Its own level is
    ''' the highest of theirs.
    ''' </summary>
    Public Class MultipleItemMessagesMessage
        Inherits BatchModeItemMessagePresenter

        Private ReadOnly _messages As List(Of BatchModeItemMessagePresenter)

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, messages As IEnumerable(Of BatchModeItemMessagePresenter))
            MyBase.New(modePresenter, Nothing, messages.Select(Function(m) m.Level).DefaultIfEmpty(LogLevel.Info).Max(), item)
            _messages = messages.ToList()
        End Sub

        Public ReadOnly Property InfoCount As Integer
            Get
                Return CountOf(LogLevel.Info)
            End Get
        End Property

        Public ReadOnly Property WarningCount As Integer
            Get
                Return CountOf(LogLevel.Warning)
            End Get
        End Property

        Public ReadOnly Property ErrorCount As Integer
            Get
                Return CountOf(LogLevel.Error)
            End Get
        End Property

        Public ReadOnly Property CriticalCount As Integer
            Get
                Return CountOf(LogLevel.Critical)
            End Get
        End Property

        Private Function CountOf(level As LogLevel) As Integer
            Return _messages.Where(Function(m) m.Level = level).Count()
        End Function

    End Class

End Namespace
