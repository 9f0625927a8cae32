Imports System.ComponentModel
Imports System.Text
Imports SolbeLia.Interfaces.Application
Imports System.Diagnostics
Imports SolbeLia.Library
Imports System.Collections.Specialized
Imports System.Collections.ObjectModel

Namespace SolbeLia.Library.Application

''' <summary>
''' Helper class to handle log entries
''' </summary>
''' <remarks></remarks>
Partial Public Class DiagnosticsViewPresenter
    Inherits PresenterBase

    'Holds the reference to the logging object
    Private _logListener As LogTraceListener
    ''' <summary>
    ''' This one collection is returned by both Entries and FilteredEntries. UpdateFilters
    ''' rebuilds it and HandleEntriesChanged appends to it.
    ''' </summary>
    Private _filteredEntries As ObservableCollection(Of LogEntry) = New ObservableCollection(Of LogEntry)
    Private _flushCommand As ICommandPresenter
    ''' <summary>
    ''' Me is passed from a field initializer, which runs before the constructor body. The
    ''' command keeps the presenter and only reads from it when executed.
    ''' </summary>
    Private _copyToClipboardCommand As ICommandPresenter
    'Filters
    Private _infoFilter As Boolean = True
    ''' <summary>
    ''' All four severity filters start on, so Information, Warning, Error and Critical entries
    ''' show at first.
    ''' </summary>
    Private _errorFilter As Boolean = True
    Private _warningFilter As Boolean = True
    Private _criticalFilter As Boolean = True
    ''' <summary>
    ''' Nothing means no severity filtering. After UpdateFilters has run, it always holds a
    ''' value, possibly 0.
    ''' </summary>
    Private _typeFilter As TraceEventType?
    Private _textFilter As String
    Private _categoryFilter As String

    ''' <summary>
    ''' Gets the flush command presenter
    ''' </summary>
    ''' <value>The flush command.</value>
    ''' <remarks></remarks>
    Public Property FlushCommand() As ICommandPresenter
        Get
            Return _flushCommand
        End Get
        Set(ByVal value As ICommandPresenter)
            _flushCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Copy the whole content into the windows clipboard
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetClipboard() As String

        'Prepare the whole text
        Dim sb As New StringBuilder()
        ' Entries is the filtered set, so hidden entries are left out of the text.
        For Each entry As LogEntry In Me.Entries
            sb.AppendLine(entry.ToString())
        Next

        Return sb.ToString()

    End Function

    ''' <summary>
    ''' Flush the current log listener
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Flush()

        ' With no listener there is nothing to flush.
        If _logListener Is Nothing Then
            Return
        End If

        _logListener.Flush()

    End Sub

    ''' <summary>
    ''' Gets the copy to clipboard command presenter
    ''' </summary>
    ''' <value>The copy to clipboard command.</value>
    ''' <remarks></remarks>
    Public Property CopyToClipboardCommand() As ICommandPresenter
        Get
            Return _copyToClipboardCommand
        End Get
        Set(ByVal value As ICommandPresenter)
            _copyToClipboardCommand = value
        End Set
    End Property

    ''' <summary>
    ''' Class to handle log entries
    ''' </summary>
    ''' <param name="application">Application to process in</param>
    ''' <remarks></remarks>
    Public Sub New(application As IApplication)
        MyBase.New(application)
        _flushCommand = New FlushCommandPresenter(application)
        _copyToClipboardCommand = New CopyToClipboardCommandPresenter(application, Me)

        'Assign log listener
        _logListener = TryCast(Trace.Listeners.Cast(Of Object)().Where(Function(l) TypeOf l Is LogTraceListener).FirstOrDefault(), LogTraceListener)
        ' UpdateFilters reads _logListener.Entries, so it is called here only once a listener
        ' was found.
        If (_logListener IsNot Nothing) Then
            AddHandler _logListener.Entries.CollectionChanged, AddressOf HandleEntriesChanged

            'Update filters
            UpdateFilters()
        End If

        UpdateState()

    End Sub

    ''' <summary>
    ''' Handle changed log entries
    ''' </summary>
    ''' <param name="sender">Source</param>
    ''' <param name="e">Change event</param>
    ''' <remarks></remarks>
    Private Sub HandleEntriesChanged(sender As Object, e As NotifyCollectionChangedEventArgs)

        ' Added entries are appended only if they pass the filters. Remove, Replace and Move
        ' are ignored, so removed entries stay listed until a Reset reloads everything.
        If e.Action = NotifyCollectionChangedAction.Add Then

            ' One event can carry several new entries.
            For Each item In e.NewItems

                'Handle item change
                Dim newItem As LogEntry = DirectCast(item, LogEntry)

                'Process the new state
                If IsFilterValid(newItem) Then

                    _filteredEntries.Add(newItem)

                End If
            Next

        ElseIf e.Action = NotifyCollectionChangedAction.Reset Then
            'reload all filters
            UpdateFilters()
        End If

    End Sub

    ''' <summary>
    ''' Update the view state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateState()


    End Sub

    ''' <summary>
    ''' Update the view state
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub Update()


    End Sub

    ''' <summary>
    ''' Return the current listerner
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TraceListener As TraceListener
        Get
            Return _logListener
        End Get
    End Property

    ''' <summary>
    ''' Test the validity of a log entry
    ''' </summary>
    ''' <param name="entry">Entry to test</param>
    ''' <returns>True is filter is validYes</returns>
    ''' <remarks></remarks>
    Public Function IsFilterValid(entry As LogEntry) As Boolean


        ' test type
        Dim isValid As Boolean = False

        If Not _typeFilter.HasValue Then

            isValid = True

        Else

            ' An entry passes when all its bits lie inside the mask. With Information (8) and
            ' Error (2) on, the mask is 10: Error gives 10 And 2 = 2 and passes, while Warning
            ' gives 10 And 4 = 0 and is rejected. Types outside these four, such as Verbose,
            ' never pass once a mask is set.
            If (_typeFilter And entry.EventType) = entry.EventType Then

                isValid = True

            Else

                isValid = False

            End If

        End If

        'test category
        If isValid AndAlso Not String.IsNullOrWhiteSpace(_categoryFilter) Then

            ' The whole category name must match, ignoring case. A blank or whitespace filter
            ' turns the category test off.
            If String.Equals(entry.Category, _categoryFilter, StringComparison.InvariantCultureIgnoreCase) Then

                isValid = True

            Else

                isValid = False

            End If

        End If

        'Test text
        If Not String.IsNullOrWhiteSpace(_textFilter) Then

            'only change if the text is a match
            If isValid Then
                ' The text test runs only when the type and category tests passed. What counts
                ' as a match is decided by LogEntry.IsText.
                isValid = entry.IsText(_textFilter)
            End If

        End If

        'This translates to true or false depending on the results
        Return isValid
    End Function

    ''' <summary>
    ''' Update the filters to be applied to the resulting entries collection
    ''' </summary>
    ''' <remarks></remarks>
    Private Sub UpdateFilters()


        'Test event types flag
        Dim flag As TraceEventType = Nothing

        ' The mask starts at 0. With all four severities off it stays 0, and no entry of these
        ' types passes.
        If _infoFilter Then

            flag = flag Or TraceEventType.Information

        End If


        If _warningFilter Then

            flag = flag Or TraceEventType.Warning

        End If


        If _errorFilter Then

            flag = flag Or TraceEventType.Error

        End If


        If _criticalFilter Then

            flag = flag Or TraceEventType.Critical

        End If

        ' The mask is stored even when it is 0, so the unfiltered branch in IsFilterValid
        ' applies only before the first call.
        _typeFilter = flag

        'Reload items
        _filteredEntries.Clear()

        If _logListener Is Nothing Then
            Return
        End If


        ' Every filter change is a full rebuild. Clear raises one Reset, then each matching
        ' entry raises its own Add.
        For Each entry As LogEntry In _logListener.Entries

            'Test item
            If IsFilterValid(entry) Then

                _filteredEntries.Add(entry)

            End If

        Next

    End Sub

    ''' <summary>
    ''' Get or set to filter for informational entries
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property InfoFilter As Boolean
        Get
            Return _infoFilter
        End Get
        Set(ByVal value As Boolean)
            _infoFilter = value
            ' Every set rebuilds the list, even when the value is unchanged. TextFilter and
            ' CategoryFilter return early on equal values instead.
            UpdateFilters()
        End Set
    End Property

    ''' <summary>
    ''' Get or set to filter for error entries
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property ErrorFilter As Boolean
        Get
            Return _errorFilter
        End Get
        Set(ByVal value As Boolean)
            _errorFilter = value
            UpdateFilters()
        End Set
    End Property

    ''' <summary>
    ''' Get or set to filter for warning entries
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property WarningFilter As Boolean
        Get
            Return _warningFilter
        End Get
        Set(ByVal value As Boolean)
            _warningFilter = value
            UpdateFilters()
        End Set
    End Property

    ''' <summary>
    ''' Get or set to filter for critical entries
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property CriticalFilter As Boolean
        Get
            Return _criticalFilter
        End Get
        Set(ByVal value As Boolean)
            _criticalFilter = value
            UpdateFilters()
        End Set
    End Property

    ''' <summary>
    ''' Gets the collected entries
    ''' </summary>
    ''' <value>Enumeration of all the logging entries</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Entries As IEnumerable(Of LogEntry)
        Get

            ' Entries and FilteredEntries return the same filtered collection.
            Return _filteredEntries

        End Get
    End Property

    ''' <summary>
    ''' Gets enumeration of the categories
    ''' </summary>
    ''' <value>Enumeration of categories</value>
    ''' <remarks></remarks>
    Public ReadOnly Property Categories As IEnumerable(Of String)
        Get

            ' The categories come straight from the listener and are not narrowed by the
            ' filters.
            If _logListener Is Nothing Then
                Return Enumerable.Empty(Of String)()
            End If

            Return _logListener.Categories

        End Get
    End Property

    ''' <summary>
    ''' Gets the filtered log entries
    ''' </summary>
    ''' <value>Filtered enumeration of all the logging entries</value>
    ''' <remarks></remarks>
    Public ReadOnly Property FilteredEntries As IEnumerable(Of LogEntry)
        Get
            Return _filteredEntries
        End Get
    End Property

    ''' <summary>
    ''' Gets or sets the filtering criteria for the text content
    ''' </summary>
    ''' <value>Current text entry</value>
    ''' <remarks></remarks>
    Public Property TextFilter As String
        Get

            Return _textFilter

        End Get
        Set(value As String)

            ' The VB string = treats Nothing and "" as equal, so switching between them skips
            ' the rebuild.
            If _textFilter = value Then
                Return
            End If

            _textFilter = value
            UpdateFilters()

        End Set
    End Property


    ''' <summary>
    ''' Gets or sets the filtering criteria for the categrical content
    ''' </summary>
    ''' <value>Current category</value>
    ''' <remarks></remarks>
    Public Property CategoryFilter As String
        Get

            Return _categoryFilter

        End Get
        Set(value As String)

            ' As with TextFilter, Nothing and "" count as equal here and do not trigger a
            ' rebuild.
            If _categoryFilter = value Then
                Return
            End If

            _categoryFilter = value
            UpdateFilters()

        End Set
    End Property

End Class
End Namespace
