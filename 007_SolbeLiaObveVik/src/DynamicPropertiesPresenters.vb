
Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Base of CustomPropertiesGroup, SummaryInfoGroup, AttributesGroup.
    ''' </summary>
    Public MustInherit Class DocumentPropertiesGroup
        Inherits SolbeLia.Library.PresenterBase

        Protected Overridable Function CreateFieldFor(cacheItem As DocumentParameter) As DynamicFieldPresenter
            Return Nothing
        End Function
    End Class

End Namespace
