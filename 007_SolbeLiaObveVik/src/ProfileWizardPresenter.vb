' A wizard over a given profile and a list of property names, which pages read through Profile and
' PropertiesToAdd. It starts at UseExistingModelsPage, and each of Next, Previous and Cancel logs
' the click to the usage proxy before the base wizard navigates or closes.
Namespace SolbeLia.ObveVik
Public Class ProfileWizardPresenter
    Inherits WizardPresenter

    Private _profile As Profile
    Private _propertiesToAdd As List(Of String)

    Sub New(ByVal serviceContainer As Interfaces.Application.IServiceContainer,
            ByVal ui As IWizardContainer,
            ByVal profile As Profile,
            ByVal propertiesToAdd As List(Of String))
        ' The base constructor creates and activates the first page before the two fields below
        ' are set, so Profile and PropertiesToAdd are Nothing during that page's construction and
        ' Activate.
        MyBase.New(serviceContainer, ui)

        _profile = profile
        _propertiesToAdd = propertiesToAdd
    End Sub

    Protected Overrides Function CreateInitialPage() As WizardPagePresenter
        ' With no previous page, this page has Index 1.
        Return New UseExistingModelsPage(Me, Nothing)
    End Function

    Public ReadOnly Property Profile As Profile
        Get
            Return _profile
        End Get
    End Property

    Public ReadOnly Property PropertiesToAdd As List(Of String)
        Get
            Return _propertiesToAdd
        End Get
    End Property

    Protected Overrides Sub OnNextPageClicked()
        UsageProxy.ObveVik6.ProfileWizardMode.Next()
        MyBase.OnNextPageClicked()
    End Sub

    Protected Overrides Sub OnPreviousPageClicked()
        UsageProxy.ObveVik6.ProfileWizardMode.Previous()

        MyBase.OnPreviousPageClicked()
    End Sub

    Public Overrides Sub OnCancelClicked()
        UsageProxy.ObveVik6.ProfileWizardMode.CancelClicked()

        MyBase.OnCancelClicked()
    End Sub
End Class
End Namespace
