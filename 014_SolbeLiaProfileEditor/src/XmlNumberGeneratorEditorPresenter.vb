' Edits a number-generator section whose counter state lives in a separate counter document file.
' Fields for current value, bounds, digits, prefix and suffix mirror that document.
' LoadCounterDocument creates the document off the UI thread and copies its values into the fields
' on the dispatcher. Property setters only record that a change was made. CommitChanges copies the
' fields into the document, runs the base commit, then saves the file at FullPath. The document is
' either a SimpleCounterDocument (digits, prefix and suffix apply) or a LegacyCounterDocument
' (format string, elements and counter reference apply). Profile events keep EnableCounterEditor
' in step with whether the profile has a directory.
Imports System.ComponentModel

Public Class XmlNumberGeneratorEditorPresenter
    Inherits GenericEditorPresenter(Of XmlNumberGeneratorSectionPresenter)

    ''' <summary>
    ''' Declared WithEvents so that the Handles clauses below subscribe to this profile. Setting it
    ''' to Nothing in Dispose detaches them.
    ''' </summary>
    Private WithEvents _profile As ObveVik.Profile
    Private _counterValueHelpCommand As ShowHelpTopicCommand
    Private _valueFormatHelpCommand As ShowHelpTopicCommand
    Private _enableCounterEditor As Boolean

    ''' <summary>
    ''' Replaced by the background load. It stays Nothing until a load finishes, and also when the
    ''' section yields no document.
    ''' </summary>
    Private _counterDocument As NumberGenerator.CounterDocument
    ''' <summary>
    ''' Each enabled flag pairs with the value after it. A cleared flag is committed as Nothing on
    ''' the document, whatever the paired value holds.
    ''' </summary>
    Private _currentValue As Integer
    Private _isMinValueEnabled As Boolean
    Private _minValue As Integer
    Private _isMaxValueEnabled As Boolean
    Private _maxValue As Integer
    Private _isNumberOfDigitsEnabled As Boolean
    Private _numberOfDigits As Integer
    Private _isPrefixEnabled As Boolean
    Private _prefix As String
    Private _isSuffixEnabled As Boolean
    Private _suffix As String

    ''' <summary>
    ''' command to browse and save as xml file
    ''' </summary>
    Private WithEvents _browseCommand As Library.Application.BrowseForFileCommand
    Private WithEvents _saveAsCommand As Library.Application.SaveFileAsCommand
    Private _testNumberGeneratorCommand As TestNumberGeneratorCommand
    ''' <summary>
    ''' Set by TestNumberGeneratorCommand with the generator's next number.
    ''' </summary>
    Private _counterTestValue As String
    ''' <summary>
    ''' An array snapshot of the legacy document's elements, taken at load. It does not follow later
    ''' changes to the document.
    ''' </summary>
    Private _legacyCounterElements As IEnumerable(Of NumberGenerator.LegacyCounterElement)

    Friend Sub New(section As XmlNumberGeneratorSectionPresenter, editorClosed As ObveVik.EditorClosedDelegate)
        MyBase.New(section, editorClosed)

        ' The command keeps a reference to this editor and is disposed together with it in
        ' Dispose.
        _testNumberGeneratorCommand = New TestNumberGeneratorCommand(Me)

        Const filterTranslationId As String = "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.BrowseForCounterFileCommand.Filter"
        ' The same translated filter is used for both the browse dialog and the save-as dialog.
        Dim filter = ServiceContainer.GetService(Of Interfaces.Application.ITranslationProvider).Translate(filterTranslationId)
        _browseCommand = New Library.Application.BrowseForFileCommand(ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.BrowseForCounterFileCommand", filter, True, False)
        _saveAsCommand = New Library.Application.SaveFileAsCommand(ServiceContainer, "Modes.ProfileEditorMode.ProfileSections.ByType.NumberGeneratorSection.SaveCounterFileAsCommand", filter, False)

        ' Assigning the WithEvents field hooks the profile handlers. UpdateState then sets the
        ' initial EnableCounterEditor and raises its notification during construction.
        Me._profile = section.RootSectionPresenter.Profile
        Me.UpdateState()

        Me._counterValueHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("CounterValue"))
        Me._valueFormatHelpCommand = New ShowHelpTopicCommand(ServiceContainer, Function() section.Section.GetHelpTopic("ValueFormat"))
    End Sub

    Public ReadOnly Property CounterValueHelpCommand() As ShowHelpTopicCommand
        Get
            Return Me._counterValueHelpCommand
        End Get
    End Property

    Public ReadOnly Property ValueFormatHelpCommand() As ShowHelpTopicCommand
        Get
            Return Me._valueFormatHelpCommand
        End Get
    End Property

    Public ReadOnly Property IsFormatted() As Boolean
        Get
            ' The cast throws InvalidCastException if the section is not a
            ' NumberGeneratorSectionBase.
            Dim ngSection = CType(Me.SectionPresenter.Section, ObveVik.NumberGeneratorSectionBase)
            Return ngSection.NumberFormat IsNot Nothing
        End Get
    End Property

    Public Property FormatString() As String
        Get
            ' Returns "" for a simple document, and also when no document is loaded, because
            ' TypeOf on Nothing is False.
            If TypeOf CounterDocument Is NumberGenerator.LegacyCounterDocument Then
                Return CType(CounterDocument, NumberGenerator.LegacyCounterDocument).FormatString
            End If

            Return String.Empty
        End Get
        Set(value As String)
            ' The change is ignored unless the document is a legacy one. For a legacy document it
            ' is written to the file immediately, bypassing CommitChanges, undo and
            ' UserMadeChanges.
            If TypeOf CounterDocument Is NumberGenerator.LegacyCounterDocument Then
                Dim legacyCounterDoc = CType(CounterDocument, NumberGenerator.LegacyCounterDocument)
                legacyCounterDoc.FormatString = value

                legacyCounterDoc.Save(Me.FullPath)
            End If
        End Set
    End Property

    Public ReadOnly Property EnableCounterEditor() As Boolean
        Get
            Return Me._enableCounterEditor
        End Get
    End Property

    Public ReadOnly Property CounterDocument() As NumberGenerator.CounterDocument
        Get
            Return Me._counterDocument
        End Get
    End Property

    ''' <summary>
    ''' This and the following editor properties raise no PropertyChanged of their own. They only
    ''' call UserMadeChanges on a real change, and their notifications come from
    ''' LoadCounterDocument.
    ''' </summary>
    Public Property CurrentValue() As Integer
        Get
            Return _currentValue
        End Get
        Set(value As Integer)
            If _currentValue = value Then
                Return
            End If

            _currentValue = value
            UserMadeChanges()
        End Set
    End Property

    Public Property IsMinValueEnabled() As Boolean
        Get
            Return _isMinValueEnabled
        End Get
        Set(value As Boolean)
            If _isMinValueEnabled = value Then
                Return
            End If

            _isMinValueEnabled = value
            UserMadeChanges()
        End Set
    End Property

    Public Property MinValue() As Integer
        Get
            Return _minValue
        End Get
        Set(value As Integer)
            If _minValue = value Then
                Return
            End If

            _minValue = value
            UserMadeChanges()
        End Set
    End Property

    Public Property IsMaxValueEnabled() As Boolean
        Get
            Return _isMaxValueEnabled
        End Get
        Set(value As Boolean)
            If _isMaxValueEnabled = value Then
                Return
            End If

            _isMaxValueEnabled = value
            UserMadeChanges()
        End Set
    End Property

    Public Property MaxValue() As Integer
        Get
            Return _maxValue
        End Get
        Set(value As Integer)
            If _maxValue = value Then
                Return
            End If

            _maxValue = value
            UserMadeChanges()
        End Set
    End Property

    Public Property IsNumberOfDigitsEnabled() As Boolean
        Get
            Return _isNumberOfDigitsEnabled
        End Get
        Set(value As Boolean)
            If _isNumberOfDigitsEnabled = value Then
                Return
            End If

            _isNumberOfDigitsEnabled = value
            UserMadeChanges()
        End Set
    End Property

    Public Property NumberOfDigits() As Integer
        Get
            Return _numberOfDigits
        End Get
        Set(value As Integer)
            If _numberOfDigits = value Then
                Return
            End If

            _numberOfDigits = value
            UserMadeChanges()
        End Set
    End Property

    Public Property IsPrefixEnabled() As Boolean
        Get
            Return _isPrefixEnabled
        End Get
        Set(value As Boolean)
            If _isPrefixEnabled = value Then
                Return
            End If

            _isPrefixEnabled = value
            UserMadeChanges()
        End Set
    End Property

    Public Property Prefix() As String
        Get
            Return _prefix
        End Get
        Set(value As String)
            ' VB string equality treats Nothing and "" as equal, so switching between the two is
            ' not recorded as a change.
            If _prefix = value Then
                Return
            End If

            _prefix = value
            UserMadeChanges()
        End Set
    End Property

    Public Property IsSuffixEnabled() As Boolean
        Get
            Return _isSuffixEnabled
        End Get
        Set(value As Boolean)
            If _isSuffixEnabled = value Then
                Return
            End If

            _isSuffixEnabled = value
            UserMadeChanges()
        End Set
    End Property

    Public Property Suffix() As String
        Get
            Return _suffix
        End Get
        Set(value As String)
            If _suffix = value Then
                Return
            End If

            _suffix = value
            UserMadeChanges()
        End Set
    End Property

    Public ReadOnly Property BrowseForCounterFileCommand() As Library.Application.BrowseForFileCommand
        Get
            Return _browseCommand
        End Get
    End Property

    Public ReadOnly Property SaveCounterFileAsCommand() As Library.Application.SaveFileAsCommand
        Get
            Return _saveAsCommand
        End Get
    End Property

    Public ReadOnly Property TestNumberGeneratorCommand() As TestNumberGeneratorCommand
        Get
            Return _testNumberGeneratorCommand
        End Get
    End Property

    Public Property CounterTestValue() As String
        Get
            Return _counterTestValue
        End Get
        Set(value As String)
            ' A notification is raised only when the value actually differs, with Nothing and ""
            ' treated as equal.
            If _counterTestValue <> value Then
                _counterTestValue = value
                Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("CounterTestValue"))
            End If
        End Set
    End Property

    Public ReadOnly Property IsLegacyCounterDocument() As Boolean
        Get
            Return Me.CounterDocument IsNot Nothing AndAlso TypeOf Me.CounterDocument Is NumberGenerator.LegacyCounterDocument
        End Get
    End Property

    Public ReadOnly Property LegacyCounterElements() As IEnumerable(Of NumberGenerator.LegacyCounterElement)
        Get
            Return _legacyCounterElements
        End Get
    End Property

    Protected Overrides Sub RevertChanges()
        MyBase.RevertChanges()

        If Me.SectionPresenter.Section.FileName Is Nothing Then
            ' With no file name on the section, the FileName editor defaults to the section name
            ' plus .cwnumx. For example, a section named Invoices gives Invoices.cwnumx.
            Me("FileName").Expression = String.Format("{0}.cwnumx", Me.SectionPresenter.Section.Name)
        End If

        ' The reload runs after the base revert and returns before the new document arrives.
        Me.LoadCounterDocument()
    End Sub

    Public ReadOnly Property FullPath() As String
        Get
            Dim expression = Me.TypedEditor(Of IO.FileInfo)("FileName").Expression
            ' A rooted expression is used as it is. With no profile directory, the relative
            ' expression is returned unchanged.
            If System.IO.Path.IsPathRooted(expression) Then
                Return expression
            ElseIf String.IsNullOrEmpty(Me.SectionPresenter.RootSectionPresenter.Profile.DirectoryName) Then
                Return expression
            End If

            ' The directory and expression are joined with no separator added. For example,
            ' C:\Profiles\ and Counter.cwnumx give C:\Profiles\Counter.cwnumx.
            Return $"{Me.SectionPresenter.RootSectionPresenter.Profile.DirectoryName}{expression}"
        End Get
    End Property

    Protected Overrides Sub CommitChanges()
        ' Pending values are copied only when a document is loaded. Otherwise the base commit
        ' still runs, and nothing is saved.
        If Me.CounterDocument IsNot Nothing Then
            Me.CounterDocument.CurrentValue = Me._currentValue
            If Me._isMinValueEnabled Then
                Me.CounterDocument.LowerBound = Me._minValue
            Else
                ' A disabled bound is stored as an empty nullable. A later load then reads it back
                ' as disabled, with a value of 0.
                Me.CounterDocument.LowerBound = Nothing
            End If
            If Me._isMaxValueEnabled Then
                Me.CounterDocument.UpperBound = Me._maxValue
            Else
                Me.CounterDocument.UpperBound = Nothing
            End If

            ' Digits, prefix and suffix exist only on simple documents, so for legacy documents
            ' these fields are not written.
            If TypeOf Me.CounterDocument Is NumberGenerator.SimpleCounterDocument Then
                Dim simpleCounter = CType(Me.CounterDocument, NumberGenerator.SimpleCounterDocument)
                If Me._isNumberOfDigitsEnabled Then
                    simpleCounter.Digits = Me._numberOfDigits
                Else
                    simpleCounter.Digits = Nothing
                End If
                If Me._isPrefixEnabled Then
                    ' An enabled but empty prefix is committed as "". The next load treats it as
                    ' disabled, because it checks IsNullOrEmpty.
                    simpleCounter.Prefix = Me._prefix
                Else
                    simpleCounter.Prefix = Nothing
                End If
                If Me._isSuffixEnabled Then
                    simpleCounter.Suffix = Me._suffix
                Else
                    simpleCounter.Suffix = Nothing
                End If
            End If
        End If

        MyBase.CommitChanges()

        If Me.CounterDocument IsNot Nothing Then
            If TypeOf Me.CounterDocument Is NumberGenerator.LegacyCounterDocument Then
                ' CounterRef is copied from the section after the base commit and before the save.
                CType(Me.CounterDocument, NumberGenerator.LegacyCounterDocument).CounterRef = Me.SectionPresenter.Section.CounterRef
            End If

            ' With an empty path the document is updated in memory but not written.
            If Not String.IsNullOrEmpty(Me.FullPath) Then
                ' If a file appeared at the path for a new document, the reload replaces the
                ' document. The values copied into it above are then not written.
                If Me._counterDocument.IsNewAndNotSaved Then
                    If IO.File.Exists(Me.FullPath) Then
                        'File has been created since the counter document is supposed to be new. Reload what is there.
                        Me.LoadCounterDocument()
                    Else
                        ' The file is written before CommitChanges returns, and a failed
                        ' save surfaces here.
                        Me._counterDocument.Save(Me.FullPath)
                    End If
                Else
                    ' An existing document is written again on every commit, overwriting the file.
                    Me._counterDocument.Save(Me.FullPath)
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Load Counter Document
    ''' </summary>
    ''' <remarks>To maintain UI responsiveness, load the counter document file asynchronously.</remarks>
    Friend Sub LoadCounterDocument()
        ' The document is created on a thread-pool task, and the field is assigned from that
        ' background thread.
        Dim loadTask As New Task(Sub()
                                     Me._counterDocument = Me.SectionPresenter.Section.CreateCounterDocument
                                 End Sub)
        ' The continuation runs whether the load succeeded or faulted, and all binding updates are
        ' marshalled to the dispatcher.
        loadTask.ContinueWith(
            Sub(t As Task)
                Dispatcher.Invoke(
                 Sub()
                     If t.IsFaulted Then
                         ' The base exception is rethrown with its original stack inside Invoke.
                         ' It comes back out of Invoke and faults the continuation task, because
                         ' the caller of LoadCounterDocument has already returned.
                         System.Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(t.Exception.GetBaseException()).Throw()
                     End If

                     ' These notifications are raised before the Nothing check, so bindings
                     ' refresh even when no document was created.
                     Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("CounterDocumentExists"))

                     Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsLegacyCounterDocument"))
                     Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("LegacyCounterDocumentElements"))

                     ' With no document, the editor fields keep whatever values they held before.
                     If Me._counterDocument Is Nothing Then
                         Return
                     End If

                     With Me.CounterDocument
                         ' Fields are assigned directly rather than through the setters, so
                         ' loading never calls UserMadeChanges.
                         Me._currentValue = .CurrentValue
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("CurrentValue"))

                         ' A nullable bound becomes a flag and a value. For example, a LowerBound
                         ' of 5 gives an enabled minimum of 5, and an empty one gives disabled and
                         ' 0.
                         If .LowerBound Is Nothing Then
                             Me._isMinValueEnabled = False
                             Me._minValue = 0
                         Else
                             Me._isMinValueEnabled = True
                             Me._minValue = .LowerBound.Value
                         End If
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsMinValueEnabled"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("MinValue"))

                         If .UpperBound Is Nothing Then
                             Me._isMaxValueEnabled = False
                             Me._maxValue = 0
                         Else
                             Me._isMaxValueEnabled = True
                             Me._maxValue = .UpperBound.Value
                         End If
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsMaxValueEnabled"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("MaxValue"))
                     End With

                     If TypeOf CounterDocument Is NumberGenerator.SimpleCounterDocument Then
                         Dim simple = CType(CounterDocument, NumberGenerator.SimpleCounterDocument)
                         If simple.Digits Is Nothing Then
                             Me._isNumberOfDigitsEnabled = False
                             Me._numberOfDigits = 0
                         Else
                             Me._isNumberOfDigitsEnabled = True
                             Me._numberOfDigits = simple.Digits.Value
                         End If
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsNumberOfDigitsEnabled"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("NumberOfDigits"))

                         ' A Nothing or empty prefix loads as disabled with an empty value, and
                         ' the suffix below works the same way.
                         If String.IsNullOrEmpty(simple.Prefix) Then
                             Me._isPrefixEnabled = False
                             Me._prefix = String.Empty
                         Else
                             Me._isPrefixEnabled = True
                             Me._prefix = simple.Prefix
                         End If
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsPrefixEnabled"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Prefix"))

                         If String.IsNullOrEmpty(simple.Suffix) Then
                             Me._isSuffixEnabled = False
                             Me._suffix = String.Empty
                         Else
                             Me._isSuffixEnabled = True
                             Me._suffix = simple.Suffix
                         End If
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("IsSuffixEnabled"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("Suffix"))
                     End If

                     If TypeOf CounterDocument Is NumberGenerator.LegacyCounterDocument Then
                         Dim legacyCounterDoc = CType(CounterDocument, NumberGenerator.LegacyCounterDocument)
                         ' ToArray takes a fixed copy, so later changes to the document's elements
                         ' appear only after the next load.
                         _legacyCounterElements = legacyCounterDoc.Elements.ToArray()

                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("FormatString"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("CounterRef"))
                         Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("LegacyCounterElements"))
                     End If
                 End Sub)
            End Sub)
        ' Start returns immediately, so the fields update later, on the dispatcher.
        loadTask.Start()
    End Sub

    Private Sub UpdateState()
        ' After disposal, or when there is no profile, EnableCounterEditor keeps its current
        ' value.
        If IsDisposed Then Return
        If Me._profile Is Nothing Then
            Return
        End If

        ' The counter editor is enabled only when the profile has a non-empty directory name.
        If String.IsNullOrEmpty(Me._profile.DirectoryName) Then
            Me._enableCounterEditor = False
        Else
            Me._enableCounterEditor = True
        End If
        Me.OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs("EnableCounterEditor"))
    End Sub

    ''' <summary>
    ''' Directory changes, loads and saves all recompute the enabled state in the same way.
    ''' </summary>
    Private Sub _profile_DirectoryNameChanged(sender As Object, e As EventArgs) Handles _profile.DirectoryNameChanged
        Me.UpdateState()
    End Sub

    Private Sub _profile_Loaded(sender As Object, e As EventArgs) Handles _profile.Loaded
        Me.UpdateState()
    End Sub

    Private Sub _profile_Saved(sender As Object, e As EventArgs) Handles _profile.Saved
        Me.UpdateState()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        ' The base dispose runs first. Clearing the WithEvents field then unhooks the profile
        ' handlers, and the test command is disposed last.
        MyBase.Dispose(disposing)

        Me._profile = Nothing

        Me._testNumberGeneratorCommand.Dispose()
    End Sub

End Class
