
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A message shown with a row of a batch mode (print, export, copy): its text, its level and
    ''' the row it belongs to.
    ''' </summary>
    Public MustInherit Class BatchModeItemMessagePresenter
        Inherits SolbeLia.Library.PresenterBase

        Private ReadOnly _modePresenter As BatchModePresenter
        Private ReadOnly _message As String
        Private ReadOnly _level As LogLevel
        Private ReadOnly _itemPresenter As TableViewItemPresenter

        Protected Sub New(modePresenter As BatchModePresenter, message As String, level As LogLevel, item As TableViewItemPresenter)
            MyBase.New(modePresenter.ServiceContainer)
            _modePresenter = modePresenter
            _message = message
            _level = level
            _itemPresenter = item
        End Sub

        Public ReadOnly Property ModePresenter As BatchModePresenter
            Get
                Return _modePresenter
            End Get
        End Property

        Public ReadOnly Property ItemPresenter As TableViewItemPresenter
            Get
                Return _itemPresenter
            End Get
        End Property

        Public Overridable ReadOnly Property Level As LogLevel
            Get
                Return _level
            End Get
        End Property

        Public Overridable ReadOnly Property Message As String
            Get
                Return _message
            End Get
        End Property

        Public Overridable ReadOnly Property DetailedMessage As String
            Get
                Return Message
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A message that a check of the row raises while the check fails.
    ''' </summary>
    Public MustInherit Class BatchModeItemValidationMessagePresenter
        Inherits BatchModeItemMessagePresenter

        Private _isValid As Boolean = True

        Protected Sub New(modePresenter As BatchModePresenter, message As String, level As LogLevel, item As TableViewItemPresenter)
            MyBase.New(modePresenter, message, level, item)
        End Sub

        Protected MustOverride Function OnValidate() As Boolean

        Public ReadOnly Property IsValid As Boolean
            Get
                Return _isValid
            End Get
        End Property

        ''' <summary>
        ''' Runs the check again; True when it passes.
        ''' </summary>
        Public Function Validate() As Boolean
            Dim valid = OnValidate()
            If valid <> _isValid Then
                _isValid = valid
                OnPropertyChanged(New ComponentModel.PropertyChangedEventArgs(NameOf(IsValid)))
            End If
            Return valid
        End Function

    End Class

    ''' <summary>
    ''' A check of the file an output of the row writes (its name and folder).
    ''' </summary>
    Public MustInherit Class OutputFileValidationMessage
        Inherits BatchModeItemValidationMessagePresenter

        Private ReadOnly _outputType As PrintModeOutputTypePresenter

        Protected Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, outputType As PrintModeOutputTypePresenter)
            MyBase.New(modePresenter, Nothing, LogLevel.Error, item)
            _outputType = outputType
        End Sub

        Public ReadOnly Property OutputType As PrintModeOutputTypePresenter
            Get
                Return _outputType
            End Get
        End Property

        ''' <summary>
        ''' Only file outputs are checked; a printer output always passes.
        ''' </summary>
        Protected Overrides Function OnValidate() As Boolean
            Dim file = TryCast(_outputType, PrintModeOutputFilePresenter)
            Return file Is Nothing OrElse OnValidateFile(file)
        End Function

        Protected Overridable Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
            Return True
        End Function

    End Class

    ''' <summary>
    ''' An error an output or a step of the row reported.
    ''' </summary>
    Public Class GeneralError
        Inherits BatchModeItemMessagePresenter

        Private ReadOnly _exception As Exception

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, message As String, exception As Exception)
            MyBase.New(modePresenter, message, LogLevel.Error, item)
            _exception = exception
        End Sub

        Public ReadOnly Property Exception As Exception
            Get
                Return _exception
            End Get
        End Property

        Public Overrides ReadOnly Property DetailedMessage As String
            Get
                If _exception Is Nothing Then Return Message
                Return _exception.ToString()
            End Get
        End Property

    End Class

    ''' <summary>
    ''' Information an output or a step of the row reported.
    ''' </summary>
    Public Class InfoMessage
        Inherits BatchModeItemMessagePresenter

        Public Sub New(modePresenter As BatchModePresenter, item As TableViewItemPresenter, message As String)
            MyBase.New(modePresenter, message, LogLevel.Info, item)
        End Sub

    End Class

    ''' <summary>
    ''' Base of .
    ''' </summary>
    Public MustInherit Class BatchModeStatePresenter
        Inherits SolbeLia.Library.PresenterBase

    End Class

    ''' <summary>
    ''' Base of PrintModeInitialStatePresenter.
    ''' </summary>
    Public MustInherit Class BatchModeInitialStatePresenter
        Inherits BatchModeStatePresenter

    End Class

    ''' <summary>
    ''' Base of PrintModeReadingStatePresenter.
    ''' </summary>
    Public MustInherit Class BatchModeReadingStatePresenter
        Inherits BatchModeStatePresenter

        Public Overridable Function GetLatestBatchProcess() As BatchProcess
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of PrintModeBrowseForDocumentStatePresenter.
    ''' </summary>
    Public MustInherit Class BatchModeBrowseForDocumentStatePresenter
        Inherits BatchModeStatePresenter

    End Class

    ''' <summary>
    ''' Base of PrintModePresenter.
    ''' </summary>
    Public MustInherit Class BatchModePresenter
        Inherits DocumentManagerModePresenter

        Protected Sub New(mode As BatchMode)
            MyBase.New(mode)
        End Sub

        Friend Overridable Function CreateBrowseForModelStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateInitialStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateReadingStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateProcessStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateWaitForInputStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateFinalStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Friend Overridable Function CreateErrorStatePresenter() As BatchModeStatePresenter
            Return Nothing
        End Function
        Protected Overridable Sub OnSelectedProfileChanged()
        End Sub
        Protected Overridable Sub OnTargetDirectoryChanged()
        End Sub
        Protected Overridable Sub UpdateColumns()
        End Sub
        Protected Overridable Function ProcessStepItemsFor(item As TableViewItemPresenter) As IEnumerable(Of Object)
            Return Nothing
        End Function
    End Class

End Namespace
