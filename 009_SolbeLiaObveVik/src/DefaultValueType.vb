' Default-value type that counts as attached only when the variable's type is an instance of T.
Namespace SolbeLia.ObveVik
    Public MustInherit Class DefaultValueType(Of T)
        Inherits DefaultValueType

        Public Sub New(section As DefaultValueBaseSection)
            MyBase.New(section)
        End Sub

        Public Sub New(e As XElement, s As DefaultValueBaseSection)
            MyBase.New(e, s)
        End Sub

        Public Overrides ReadOnly Property IsAttachedToVariable As Boolean
            Get
                ' When VariableType is Nothing, TypeOf yields False, so the value is treated as
                ' unattached.
                Return TypeOf VariableType Is T
            End Get
        End Property
    End Class
End Namespace
