' Shows custom properties found in part documents as the first property selection page, after the
' drawings selection page. Activate reaches two pages back to the page that read the model folder
' and passes its part list to the shared base processing. The assembly page it leads to is created
' once and reused, so its selections survive moving back and forth.
Namespace SolbeLia.ObveVik
Public Class PartPropertiesPage
    Inherits PropertiesToIncludePage
    Public Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent, previousPage)
        Me.Title = "Part Properties"
    End Sub

    Private _nextPage As AssemblyPropertiesPage
    Public Overloads ReadOnly Property PreviousPage As SelectDrawingsPage
        Get
            Return MyBase.PreviousPage
        End Get
    End Property

    Public Overrides ReadOnly Property Header As String
        Get
            Return "Part properties"
        End Get
    End Property

    Public Overrides ReadOnly Property Message As String
        Get
            Return "These properties were found in part documents. Please select the properties you would like to include in your ObveVik profile."
        End Get
    End Property

    Public Overrides ReadOnly Property IconResourceKey As String
        Get
            Return "Parts"
        End Get
    End Property

    Public Overrides Sub Activate()
        MyBase.Activate()
        Dim usePage = PreviousPage.PreviousPage
        'The above is an instance of UseExistingModelsPage.  From this we can get a list of parts:
        ProcessDocuments(usePage.Parts)
    End Sub

    Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        If _nextPage Is Nothing Then
            _nextPage = New AssemblyPropertiesPage(Me.Parent, Me)
        End If
        Return _nextPage
    End Function
End Class
End Namespace
