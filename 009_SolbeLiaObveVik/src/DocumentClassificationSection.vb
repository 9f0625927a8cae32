Namespace SolbeLia.ObveVik
''' <summary>
''' Base class for document level fixed classifications
''' </summary>
Public MustInherit Class DocumentClassificationSection
    Inherits FixedClassificationSection

    Protected Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub

    ''' <summary>
    ''' Parameterless constructor for sections created without an element.
    ''' </summary>
    Protected Sub New()
    End Sub
    
End Class
End Namespace
