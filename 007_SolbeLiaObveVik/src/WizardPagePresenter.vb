' Base presenter for one wizard page, holding its title, its owning wizard and the page before it.
' Pages form a backward chain through PreviousPage; Index counts the position along it, and
' Progress turns that into a percentage of the wizard's PageCount. The overridable hooks do
' nothing by default, except that Resume calls UpdateState and OnNextPageClicked allows moving on.
Namespace SolbeLia.ObveVik
Public MustInherit Class WizardPagePresenter
    Inherits Library.PresenterBase

    Private _title As String
    Private _previousPage As WizardPagePresenter
    Private _parent As WizardPresenter

    Public Sub New(ByVal parent As WizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent.ServiceContainer)

        _parent = parent
        _previousPage = previousPage
    End Sub

    Public Property Title As String
        Get
            Return _title
        End Get
        Protected Set(ByVal value As String)
            _title = value
        End Set
    End Property

    ReadOnly Property PreviousPage As WizardPagePresenter
        Get
            Return _previousPage
        End Get
    End Property

    ReadOnly Property Index As Integer
        Get
            ' Counts this page plus each page behind it, so a page with two before it gets Index
            ' 3.
            Dim i As Integer = 1
            Dim pp = _previousPage
            While pp IsNot Nothing
                i = i + 1
                pp = pp.PreviousPage
            End While
            Return i
        End Get
    End Property

    ReadOnly Property Progress As Integer
        Get
            ' The / operator divides as floating point before CInt rounds, so page 2 of 3 gives
            ' 66.67 and then 67.
            Return CInt(Index / Parent.PageCount * 100)
        End Get
    End Property

    ReadOnly Property Parent As WizardPresenter
        Get
            Return _parent
        End Get
    End Property

    Public Overridable Sub Pause()

    End Sub

    Public Overridable Sub [Resume]()
        UpdateState()
    End Sub

    Public Overridable Sub Activate()

    End Sub

    Public Overridable Function OnNextPageClicked() As Boolean
        Return True
    End Function

    Public Overridable Sub OnCancelClicked()

    End Sub

    Public Overridable Sub OnOkClicked()

    End Sub

    Public Overridable Sub UpdateState()

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
    End Sub

    ''' <summary>
    ''' The wizard passes Nothing here when counting pages and the current page when moving forward;
    ''' returning Nothing ends both.
    ''' </summary>
    Public Overridable Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        Return Nothing
    End Function
End Class
End Namespace
