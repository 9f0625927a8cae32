' Edits a query-list section, where the query string is kept out of the generic property editors
' and instead drives refreshes of the result table. A refresh happens when the update command runs
' or, for the top-level editor only, one second after the last QueryString change. Either way,
' pending changes are committed first and the table is read afterwards. ReadTable reads the
' contents, synchronizes the section's table on a background task, and reads again. It sets
' IsValid only when no error message was recorded, and disposing the presenter ends the throttled
' subscription.
Imports SolbeLia.Library
Imports SolbeLia.ObveVik
Imports System.ComponentModel
Imports System.Reactive
Imports System.Reactive.Linq

Public Class QueryListEditorPresenter
    Inherits ListEditorPresenter(Of QueryListSection)

    Private _queryHelpCommand As ShowHelpTopicCommand

    Friend Sub New(section As QueryListSectionPresenter, editorClosed As EditorClosedDelegate)
        MyBase.New(section, editorClosed)
        ' The help topic is given as a function, so the section lookup is deferred until the
        ' command invokes it.
        Me._queryHelpCommand = New ShowHelpTopicCommand(Me.ServiceContainer, Function() section.Section.GetHelpTopic("Query"))
    End Sub

    Public ReadOnly Property [QueryHelpCommand] As ShowHelpTopicCommand
        Get
            Return Me._queryHelpCommand
        End Get
    End Property

    ''' <summary>
    ''' Field initializers run after the base constructor, so the command's constructor can already
    ''' read QueryString and subscribe to PropertyChanged on this editor.
    ''' </summary>
    Private WithEvents [_updateTableCommand] As [UpdateTableCommand] = New [UpdateTableCommand](Me)

    Public ReadOnly Property [UpdateTableCommand] As UpdateTableCommand
        Get
            Return Me._updateTableCommand
        End Get
    End Property

    Public Property [QueryString] As String
        Get
            Return Me(NameOf(QueryString)).Value
        End Get
        Set
            ' The setter writes the named property's Expression, while the getter returns its
            ' evaluated Value.
            Me(NameOf(QueryString)).Expression = Value
        End Set
    End Property

    Protected Overrides Function [IncludeEditor](editor As ProfileSectionPropertyEditorPresenter) As Boolean
        ' Do not include the query expression since it is handle seperately.
        If editor.Property.PropertyInfo.Name = NameOf(QueryString) Then
            Return False
        End If
        Return MyBase.IncludeEditor(editor)
    End Function


    Private Sub [_updateTableCommand_Executed](sender As Object, e As EventArgs) Handles [_updateTableCommand].Executed
        ' Committing first makes the table read use the query currently typed, not the last saved
        ' one.
        Me.CommitChanges()
        Me.ReadTable()
    End Sub

    Private _updateTableSubscription As IDisposable

    Protected Overrides Sub AttachThrottledEvents()
        MyBase.AttachThrottledEvents()

        ' Nested editors get no automatic refresh, which leaves the update command as their only
        ' trigger.
        If Me Is Me.ProfileEditorModePresenter.TopLevelEditor Then

            ' Save Query Modifications within ListEditor

            Dim arePropertiesChanged As IObservable(Of EventPattern(Of PropertyChangedEventArgs)) =
                From e As EventPattern(Of PropertyChangedEventArgs) In Observable.FromEventPattern(Of PropertyChangedEventArgs)(Me, "PropertyChanged")
                Where {NameOf(Me.QueryString)}.Contains(e.EventArgs.PropertyName)
                Select e

            ' For example, with edits at 0s, 0.4s and 0.9s, a single refresh runs at about 1.9s.
            ' ObserveOnDispatcher moves that callback back to the UI thread.
            Me._updateTableSubscription = arePropertiesChanged _
                                                         .Throttle(TimeSpan.FromSeconds(1)) _
                                                         .ObserveOnDispatcher _
                                                         .Subscribe(Sub()
                                                                        Me.CommitChanges()
                                                                        Me.ReadTable()
                                                                    End Sub)

        End If
    End Sub


    Protected Overrides Sub Dispose(disposing As Boolean)
        Call MyBase.Dispose(disposing)
        ' The subscription is only created for the top-level editor, so it may be absent here.
        If Me._updateTableSubscription IsNot Nothing Then
            Me._updateTableSubscription.Dispose()
        End If
    End Sub

    ''' <summary>
    ''' Refreshes the table reader
    ''' </summary>
    Private Sub ReadTableContents()
        MyBase.ReadTable()
    End Sub

    ''' <summary>
    ''' Reads the result of and updates the table section dependencis of the list
    '''
    ''' </summary>
    Protected Overrides Async Sub ReadTable()

        Try
            Me.IsReadingTable = True
            Me.ErrorMessage = String.Empty
            ' IsValid stays false for the whole read and only becomes true once synchronization
            ' has finished without an error.
            Me.IsValid = False
            Me.ReadTableContents() ' To update column values.
            Dim cancellationTokenSource = New System.Threading.CancellationTokenSource()
            Try
                ' Synchronization runs off the UI thread. Its exceptions are not rethrown: they
                ' are marshalled through the Dispatcher into ErrorMessage, and the second read
                ' still runs.
                Await System.Threading.Tasks.Task.Run(Sub()
                                                          Try
                                                              ' Update the query table
                                                              Me.SectionPresenter.Section.SynchronizeTable(cancellationTokenSource.Token, Nothing)
                                                          Catch ex As Exception

                                                              Me.Dispatcher.Invoke(Sub()
                                                                                       Me.ErrorMessage = ex.Message
                                                                                   End Sub)
                                                          End Try
                                                      End Sub)
            Finally
                If cancellationTokenSource IsNot Nothing Then
                    cancellationTokenSource.Dispose()
                End If
            End Try

            ' This second read picks up the rows produced by the synchronization.
            Me.ReadTableContents()

            ' For example, if synchronization threw, ErrorMessage holds that exception's message,
            ' and IsValid remains false.
            If String.IsNullOrEmpty(Me.ErrorMessage) Then
                Me.IsValid = True
            End If
        Catch ex As Exception
            Me.ErrorMessage = ex.Message
        Finally
            Me.IsReadingTable = False
        End Try
    End Sub


End Class
