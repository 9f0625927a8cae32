Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Progress message of an application sequencer (the standalone, copy and export runs).
    ''' </summary>
    Public Class ApplicationSequencerFeed
        Inherits Library.FeedBase

        Public Sub New(message As String, source As Object)
            MyBase.New(message, source)
        End Sub

        Public Sub New(message As String, source As Object, level As TraceLevel)
            MyBase.New(message, source, level)
        End Sub

    End Class

End Namespace
