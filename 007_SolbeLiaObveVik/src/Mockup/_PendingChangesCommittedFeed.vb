Imports SolbeLia.Library

Namespace SolbeLia.ObveVik.Mockup
    ''' <summary>
    ''' Feed item announcing that pending changes were committed. ParameterIds lists the parameters
    ''' involved.
    ''' </summary>
    Public Class PendingChangesCommittedFeed
        Inherits FeedBase

        Private _parameterIds As String()

        ''' <summary>
        ''' Create a new instance of the <see cref="PendingChangesCommittedFeed" /> class.
        ''' </summary>
        ''' <param name="message">The text describing the feed item.</param>
        ''' <param name="source">The object that created the feed item.</param>
        Sub New(ByVal message As String, ByVal source As Object, ByVal parameterIds As String())
            MyBase.New(message, source)
            ' The array reference is stored, not copied, so later changes by the caller show
            ' through ParameterIds.
            _parameterIds = parameterIds
        End Sub

        Public ReadOnly Property ParameterIds As String()
            Get
                Return _parameterIds
            End Get
        End Property

    End Class
End Namespace
