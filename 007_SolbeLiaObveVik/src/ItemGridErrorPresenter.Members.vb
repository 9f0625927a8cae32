Namespace SolbeLia.ObveVik

    Partial Public Class ItemGridErrorPresenter

        ''' <summary>
        ''' The exception behind the message, if any.
        ''' </summary>
        Public Property Exception As Exception

        Public ReadOnly Property HasException As Boolean
            Get
                Return Exception IsNot Nothing
            End Get
        End Property

        Public ReadOnly Property ExceptionMessage As String
            Get
                Return Exception?.Message
            End Get
        End Property

        Public ReadOnly Property ExceptionStackTrace As String
            Get
                Return Exception?.StackTrace
            End Get
        End Property

    End Class

End Namespace
