' Contract for anything that accepts a plain text message to notify.
Namespace SolbeLia.ObveVik
    Public Interface INotifier
        Sub Notify(message As String)
    End Interface
End Namespace
