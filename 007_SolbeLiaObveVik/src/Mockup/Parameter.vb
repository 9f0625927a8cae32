Namespace SolbeLia.ObveVik.Mockup
    ''' <summary>
    ''' Represent a named parameter with a value.
    ''' </summary>
    Public Class Parameter

        Public Sub New()
        End Sub

        ''' <summary>
        ''' Both fields start as Nothing rather than an empty string, so Name and Value return
        ''' Nothing until they are assigned.
        ''' </summary>
        Private _name As String
        Private _value As String

        ''' <summary>
        ''' Gets/Sets the parameter name.
        ''' </summary>
        Public Property Name As String
            Get
                Return _name
            End Get
            Set(value As String)
                _name = value
            End Set
        End Property

        ''' <summary>
        ''' Gets/Sets the parameter value.
        ''' </summary>
        Public Property Value As String
            Get
                Return _value
            End Get
            Set(value As String)
                _value = value
            End Set
        End Property

    End Class

End Namespace
