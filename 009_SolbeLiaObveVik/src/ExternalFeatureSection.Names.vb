Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class ExternalFeatureSection

        ''' <summary>
        ''' The name the feature is shown by.
        ''' </summary>
        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Name As String
            Get
                Return [Property]("Name").Value
            End Get
            Set(value As String)
                [Property]("Name").Value = value
            End Set
        End Property

        <IsEditableProperty>
        <PropertyCategory("GeneralProperties")>
        Public Property Description As String
            Get
                Return [Property]("Description").Value
            End Get
            Set(value As String)
                [Property]("Description").Value = value
            End Set
        End Property

    End Class

End Namespace
