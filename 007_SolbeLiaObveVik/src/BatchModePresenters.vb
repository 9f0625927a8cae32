
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of EmptyOutputFileFileNameMessage, EmptyOutputDirectoryNameMessage, InvalidOutputFileNameCharactersMessage, InvalidOutputDirectoryNameCharactersMessage, TargetDirectoryDoesNotExistFileValidationMessage.
    ''' </summary>
    Public MustInherit Class OutputFileValidationMessage
        Inherits BatchModeItemValidationMessagePresenter

        Protected Overridable Function OnValidateFile(p As PrintModeOutputFilePresenter) As Boolean
            Return Nothing
        End Function
        Public Overridable ReadOnly Property Message As String
            Get
                Return Nothing
            End Get
        End Property
        Public Overridable ReadOnly Property DetailedMessage As String
            Get
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Base of DrawingFileNameMismatchValidationMessagePresenter.
    ''' </summary>
    Public MustInherit Class BatchModeItemValidationMessagePresenter
        Inherits SolbeLia.Library.PresenterBase

        Protected Overridable Function OnValidate() As Boolean
            Return Nothing
        End Function
    End Class

    ''' <summary>
    ''' Base of BatchModeItemMessagesSummaryMessage, NoMessagesMessage, TestMessage.
    ''' </summary>
    Public MustInherit Class BatchModeItemMessagePresenter
        Inherits SolbeLia.Library.PresenterBase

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
        Inherits ModePresenterBase

        Public Overridable ReadOnly Property ProfileUserInterface As UserInterfaceElementPresenter
            Get
                Return Nothing
            End Get
        End Property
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
        Protected Overridable Function CreateTableViewPresenter() As TableViewPresenter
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
