Imports SolbeLia.Interfaces.Cad
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' Base class for building component classifications
''' </summary>
Public MustInherit Class PartsClassificationSectionBase
    Inherits DocumentClassificationSection

    Protected Sub New(ByVal element As XElement)
        MyBase.New(element)
    End Sub

    ''' <summary>
    ''' Parameterless constructor; no element is passed to the base.
    ''' </summary>
    Protected Sub New()
    End Sub
    
End Class
End Namespace
