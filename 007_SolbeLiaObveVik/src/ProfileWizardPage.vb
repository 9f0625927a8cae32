' Base for profile wizard pages that react to the active document. On Activate or Resume it
' reports the page to the usage proxy and subscribes to the document context service. It keeps
' only active-changed, destroyed and loaded feeds, throttled and delivered on the dispatcher, and
' each one that passes calls OnActiveDocumentChanged. If a document path is already set, it calls
' OnActiveDocumentChanged at once rather than waiting for a feed. Pause and Dispose drop the
' subscription, so subclasses only override the hook.
Imports System.Reactive.Linq
Imports System.Reactive.Concurrency
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik
Public MustInherit Class ProfileWizardPage
    Inherits WizardPagePresenter

    Private _documentContextSubscription As IDisposable
    Private _dcs As IDocumentContextService

    Friend Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent, previousPage)
    End Sub

    Public Overrides Sub Activate()
        UsageProxy.ObveVik6.ProfileWizardMode.PageActivated(Me.GetType.Name)

        MyBase.Activate()
        ' The service must be fetched before subscribing, because SubscribeDocumentContext reads
        ' _dcs.
        _dcs = ServiceContainer.GetService(Of IDocumentContextService)()
        SubscribeDocumentContext()

        If Not String.IsNullOrEmpty(_dcs.ActiveDocumentPath) Then
            OnActiveDocumentChanged()
        End If
    End Sub

    Private Sub SubscribeDocumentContext()
        ' Throttle passes a feed only after one second goes by with no newer one, so a burst such
        ' as load then activate gives one call with the last feed. ObserveOn uses the dispatcher
        ' that is current when the subscription is made.
        _documentContextSubscription = _dcs.Where(Function(feed As IDocumentContextFeed)
                                                      Return TypeOf feed Is IActiveDocumentChangedFeed _
                                                          Or TypeOf feed Is IDocumentDestroyedFeed _
                                                          Or TypeOf feed Is IDocumentLoadedFeed
                                                  End Function) _
                                             .Select(Function(feed As IDocumentContextFeed)
                                                         Return feed
                                                     End Function).Throttle(TimeSpan.FromSeconds(1)) _
                                             .ObserveOn(DispatcherScheduler.Current) _
                                             .Subscribe(AddressOf HandleDocumentContextServiceFeed)
    End Sub

    Protected ReadOnly Property DocumentContextService As IDocumentContextService
        Get
            Return _dcs
        End Get
    End Property

    Private Sub HandleDocumentContextServiceFeed(ByVal feed As IFeed)
        If TypeOf feed Is IActiveDocumentChangedFeed _
            Or TypeOf feed Is IDocumentDestroyedFeed _
            Or TypeOf feed Is IDocumentLoadedFeed Then

            OnActiveDocumentChanged()
        End If
    End Sub

    Public Overrides Sub Pause()
        MyBase.Pause()

        ' This stops feeds while another page is shown; Resume puts a fresh subscription in the
        ' same field.
        _documentContextSubscription.Dispose()
    End Sub

    Public Overrides Sub [Resume]()
        UsageProxy.ObveVik6.ProfileWizardMode.PageActivated(Me.GetType.Name)

        MyBase.[Resume]()

        SubscribeDocumentContext()

        If Not String.IsNullOrEmpty(_dcs.ActiveDocumentPath) Then
            OnActiveDocumentChanged()
        End If
    End Sub

    Public Overridable Sub OnActiveDocumentChanged()

    End Sub

    Public Overridable Sub OnDocumentLoaded(ByVal fileName As String)

    End Sub

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        MyBase.Dispose(disposing)
        _documentContextSubscription.Dispose()
        _dcs = Nothing
    End Sub
End Class
End Namespace
