' Drives a multi-page wizard shown in a container and exposes cancel, next and previous commands
' whose Executed events route to overridable handlers. The constructor builds the commands,
' creates and activates the subclass's first page, and then counts pages by following
' GetNextPage(Nothing). Moving forward pauses the current page and pushes it on a stack; moving
' back disposes the current page, pops the one before it and resumes it. Cancel lets the page
' react first and then closes the container.
Namespace SolbeLia.ObveVik
Public MustInherit Class WizardPresenter
    Inherits Library.PresenterBase

    Private _pageCount As Integer

    Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer, ByVal container As IWizardContainer)
        MyBase.New(serviceContainer)

        _cancelCommand = New Library.SimpleCommand(serviceContainer, Nothing)
        _nextPageCommand = New Library.SimpleCommand(serviceContainer, Nothing)
        _previousPageCommand = New Library.SimpleCommand(serviceContainer, Nothing)

        _container = container

        ' This overridable call runs from the base constructor, before any field a subclass sets
        ' in its own constructor.
        _currentPage = CreateInitialPage()
        _currentPage.Activate()
        UpdatePageCount(_currentPage)
    End Sub

    Protected MustOverride Function CreateInitialPage() As WizardPagePresenter

    Public ReadOnly Property PageCount() As Integer
        Get
            Return _pageCount
        End Get
    End Property

    Private Sub UpdatePageCount(ByVal initialPage As WizardPagePresenter)
        Dim p = initialPage
        Dim pCount As Integer = 1

        ' Counting passes Nothing as the previous page, so it follows each page's default
        ' successor; with pages A to B to C, the loop stops at C's Nothing and stores 3.
        p = p.GetNextPage(Nothing)
        While p IsNot Nothing
            pCount = pCount + 1
            p = p.GetNextPage(Nothing)
        End While

        _pageCount = pCount
        OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(PageCount)))
    End Sub

    Private _container As IWizardContainer
    ReadOnly Property Container As IWizardContainer
        Get
            Return _container
        End Get
    End Property

    Private _currentPage As WizardPagePresenter
    ReadOnly Property CurrentPage As WizardPagePresenter
        Get
            Return _currentPage
        End Get
    End Property

    WithEvents _cancelCommand As Library.SimpleCommand
    ReadOnly Property CancelCommand As Library.SimpleCommand
        Get
            Return _cancelCommand
        End Get
    End Property

    WithEvents _nextPageCommand As Library.SimpleCommand
    ReadOnly Property ShowNextPageCommand As Library.SimpleCommand
        Get
            Return _nextPageCommand
        End Get
    End Property

    WithEvents _previousPageCommand As Library.SimpleCommand
    ReadOnly Property ShowPreviousPageCommand As Library.SimpleCommand
        Get
            Return _previousPageCommand
        End Get
    End Property

    Friend Sub ActivateNextPage()
        ' The current page picks its successor; when it returns Nothing, the wizard stays where it
        ' is and raises no change.
        Dim np As WizardPagePresenter = _currentPage.GetNextPage(_currentPage)
        If np IsNot Nothing Then
            ' The page is paused rather than disposed, because the stack keeps it for going back.
            _currentPage.Pause()

            _previousPages.Push(_currentPage)
            _currentPage = np
            np.Activate()

            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(CurrentPage)))
        End If
    End Sub

    Private Sub _nextPageCommand_Executed(sender As Object, e As EventArgs) Handles _nextPageCommand.Executed
        OnNextPageClicked()
    End Sub

    Private Sub _previousPageCommand_Executed(sender As Object, e As EventArgs) Handles _previousPageCommand.Executed
        OnPreviousPageClicked()
    End Sub

    Protected Overridable Sub OnNextPageClicked()
        ' A page can block moving on by returning False.
        If _currentPage.OnNextPageClicked() Then
            ActivateNextPage()
        End If
    End Sub

    Private _previousPages As New Stack(Of WizardPagePresenter)()
    Protected Overridable Sub OnPreviousPageClicked()
        If _previousPages.Count > 0 Then
            If _currentPage IsNot Nothing Then
                ' The page being left is disposed, not paused, because nothing keeps a reference
                ' to it once _currentPage is replaced.
                _currentPage.Dispose()
            End If

            Dim pp As WizardPagePresenter = _previousPages.Pop()
            _currentPage = pp
            pp.[Resume]()
            OnPropertyChanged(New System.ComponentModel.PropertyChangedEventArgs(NameOf(CurrentPage)))
        End If
    End Sub

    Public Overridable Sub OnCancelClicked()
        _currentPage.OnCancelClicked()
        _container.Close(False)
    End Sub

    Private Sub _cancelCommand_Executed(sender As Object, e As EventArgs) Handles _cancelCommand.Executed
        OnCancelClicked()
    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)

        If _currentPage IsNot Nothing Then
            _currentPage.Dispose()
        End If

        ' Pages still on the stack were only paused, so they are disposed here as well.
        For Each pp In _previousPages
            pp.Dispose()
        Next
    End Sub
End Class
End Namespace
