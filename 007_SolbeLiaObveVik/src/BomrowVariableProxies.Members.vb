Namespace SolbeLia.ObveVik

    Partial Public Class BomrowVariableProxy

        Protected Overrides ReadOnly Property DerivedConfigurationCaches As IEnumerable(Of Cache)
            Get
                If _bomRow Is Nothing Then Return {}
                Return _bomRow.DerivedConfigurationCaches
            End Get
        End Property

    End Class

End Namespace
