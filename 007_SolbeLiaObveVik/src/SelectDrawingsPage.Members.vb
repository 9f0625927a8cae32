Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Partial Public Class SelectDrawingsPage

        Private _nextPage As PartPropertiesPage

        Public Sub New(ByVal parent As ProfileWizardPresenter, ByVal previousPage As WizardPagePresenter)
            MyBase.New(parent, previousPage)
            Me.Title = "Select Drawings"
        End Sub

        ''' <summary>
        ''' The page before this one must be a UseExistingModelsPage, or the conversion fails.
        ''' </summary>
        Public Overloads ReadOnly Property PreviousPage As UseExistingModelsPage
            Get
                Return CType(MyBase.PreviousPage, UseExistingModelsPage)
            End Get
        End Property

        ''' <summary>
        ''' Names of the properties that the notes of the drawings read on the previous page link to,
        ''' each once, in the order first met.
        ''' </summary>
        Public ReadOnly Property TitleBlockProperties As List(Of String)
            Get
                Dim names As New List(Of String)
                For Each drawingPresenter In PreviousPage.Drawings
                    Dim links As IEnumerable(Of IPropertyLink)
                    Try
                        links = drawingPresenter.Document.PropertyLinks
                    Catch ex As NotImplementedException
                        ' A context that reads no notes (the file system) knows no links.
                        Continue For
                    End Try
                    For Each link In links
                        If Not names.Contains(link.PropertyName, StringComparer.InvariantCultureIgnoreCase) Then
                            names.Add(link.PropertyName)
                        End If
                    Next
                Next
                Return names
            End Get
        End Property

        Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
            If _nextPage Is Nothing Then
                _nextPage = New PartPropertiesPage(Me.Parent, Me)
            End If
            Return _nextPage
        End Function

    End Class

End Namespace
