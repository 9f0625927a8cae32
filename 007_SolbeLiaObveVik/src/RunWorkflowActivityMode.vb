Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' A document manager mode with no screen of its own: workflows run in it when the application
    ''' has no document manager mode active.
    ''' </summary>
    Public Class RunWorkflowActivityMode
        Inherits DocumentManagerMode

        Public Sub New(application As IApplication)
            MyBase.New(application)
        End Sub

    End Class

End Namespace
