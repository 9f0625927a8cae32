' Shows the custom properties found in assembly documents as the wizard page after the part
' properties page. Activate walks three pages back along the chain to the page that read the model
' folder and hands its assembly list to the shared base processing. GetNextPage creates the
' drawing properties page once and reuses it.
Namespace SolbeLia.ObveVik
Public Class AssemblyPropertiesPage
    Inherits PropertiesToIncludePage
    Public Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent, previousPage)
        Me.Title = "Assembly Properties"
    End Sub

    Private _nextPage As DrawingPropertiesPage
    Public Overloads ReadOnly Property PreviousPage As PartPropertiesPage
        Get
            Return MyBase.PreviousPage
        End Get
    End Property

    Public Overrides ReadOnly Property Header As String
        Get
            Return "Assembly properties"
        End Get
    End Property

    Public Overrides ReadOnly Property Message As String
        Get
            Return "These properties were found in assembly documents. Please select the properties you would like to include in your ObveVik profile."
        End Get
    End Property

    Public Overrides ReadOnly Property IconResourceKey As String
        Get
            Return "Assemblies"
        End Get
    End Property

    Public Overrides Sub Activate()
        MyBase.Activate()
        Dim usePage = Me.PreviousPage.PreviousPage.PreviousPage
        'The above is an instance of UseExistingModelsPage.  From this we can get a list of assemblies:
        ProcessDocuments(usePage.Assemblies)
    End Sub

    ''' <summary>
    ''' Reusing the stored instance means that going back and forward again returns the same drawing
    ''' page with its earlier selections.
    ''' </summary>
    Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        If _nextPage Is Nothing Then
            _nextPage = New DrawingPropertiesPage(Me.Parent, Me)
        End If
        Return _nextPage
    End Function
End Class
End Namespace
