''' <summary>
''' Generic base that shadows Command with a version cast to T, so subclasses read their own command
''' type without casting.
''' </summary>
Public MustInherit Class TypedCommandImplementation(Of T As Command) : Inherits CommandImplementation
    Protected Sub New(ByVal info As T)
        MyBase.New(info)
    End Sub

    Public Overloads ReadOnly Property Command As T
        Get
            Return DirectCast(MyBase.Command, T)
        End Get
    End Property
End Class
