' Shows custom properties for drawing documents as the last selection page before the preview. On
' activation it rebuilds its state. Names already selected on the assembly and part pages are
' recorded for exclusion. The title block property names from the drawings selection page are
' added first, and then the drawing documents from the model folder page are processed.
Namespace SolbeLia.ObveVik
Public Class DrawingPropertiesPage
    Inherits PropertiesToIncludePage

    Public Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
        MyBase.New(parent, previousPage)
        Me.Title = "Drawing Properties"
    End Sub

    Public Overloads ReadOnly Property PreviousPage As AssemblyPropertiesPage
        Get
            Return MyBase.PreviousPage
        End Get
    End Property

    Public Overrides ReadOnly Property Header As String
        Get
            Return "Drawing properties"
        End Get
    End Property

    Public Overrides ReadOnly Property Message As String
        Get
            Return "These properties were found in drawing documents. Please select the properties you would like to include in your ObveVik profile."
        End Get
    End Property

    Public Overrides ReadOnly Property IconResourceKey As String
        Get
            Return "Drawings"
        End Get
    End Property

    Public Overrides Sub Activate()
        MyBase.Activate()
        'The following code retrieves a list of drawing documents from the UseExistingModelsPage.
        Dim usePage = Me.PreviousPage.PreviousPage.PreviousPage.PreviousPage
        ' Clearing both collections makes every visit rebuild from the current selections on the
        ' earlier pages instead of accumulating entries from previous visits.
        Properties.Clear()
        PropertyNamesToExclude.Clear()
        'Build a list of properties already selected on the part and assembly pages:
        For Each p As CustomPropertyPresenter In Me.PreviousPage.SortedProperties 'Assembly properties page
            If p.IsSelected Then
                PropertyNamesToExclude.Add(p.PropertyName)
            End If
        Next
        For Each p As CustomPropertyPresenter In Me.PreviousPage.PreviousPage.SortedProperties 'Part properties page
            If p.IsSelected Then
                PropertyNamesToExclude.Add(p.PropertyName)
            End If
        Next
        'Add the properties used in the title block:
        Dim titleProps = Me.PreviousPage.PreviousPage.PreviousPage.TitleBlockProperties
        ' These rows start selected with the first type choice and are added before any properties
        ' found by processing the drawings.
        For Each name As String In titleProps
            Properties.Add(name, New CustomPropertyPresenter(Me.ServiceContainer,
                                                             name,
                                                             Me.PropertyTypes))
        Next
        ProcessDocuments(usePage.Drawings)
    End Sub

    Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        ' Unlike the earlier pages, a new preview page is built on every call, so no preview page
        ' state is kept between visits.
        Return New PreviewPage(Me.Parent, Me)
    End Function
End Class
End Namespace
