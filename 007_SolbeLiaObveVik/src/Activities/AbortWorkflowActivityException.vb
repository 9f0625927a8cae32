Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.ObveVik.Activities
    ''' <summary>
    ''' Safe to raise from within activities - will immediately abort the current workflow and will display the message with cancellation.
    ''' </summary>
    Public Class AbortWorkflowActivityException
        Inherits UserFriendlyException

        ''' <summary>
        ''' This message is what the user sees when the workflow is aborted.
        ''' </summary>
        Public Sub New(message As String)
            MyBase.New(message)
        End Sub

    End Class
End Namespace
