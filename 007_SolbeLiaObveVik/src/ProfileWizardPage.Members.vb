Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class ProfileWizardPage

        ''' <summary>
        ''' Completes the wizard from this page; the last page builds the profile.
        ''' </summary>
        Public Overridable Sub Finish()
        End Sub

        ''' <summary>
        ''' The user picked a document on this page.
        ''' </summary>
        Public Overridable Sub DocumentSelected(document As IDocument)
        End Sub

        ''' <summary>
        ''' Work the page does when it becomes the current page.
        ''' </summary>
        Protected Overridable Function OnActivatedAsync() As System.Threading.Tasks.Task
            Return System.Threading.Tasks.Task.FromResult(0)
        End Function

    End Class

End Namespace
