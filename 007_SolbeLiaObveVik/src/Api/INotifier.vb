Namespace SolbeLia.ObveVik.Api
    ''' <summary>
    ''' Implemented by ObveVik, which forwards to the host, and by ProfileElementNotifier.
    ''' </summary>
    Public Interface INotifier
        Sub Notify(message As String)
    End Interface
End Namespace
