Imports SolbeLia.ObveVik.Activities.Api
Imports SolbeLia.Interfaces.Cad

Namespace SolbeLia.ObveVik.Activities

    ''' <summary>
    ''' The cad session StartCadSession hands to its handler: the document context of the session,
    ''' which QuitCadSession closes and UsingActiveDocument reads the active document from.
    ''' </summary>
    Public Class CadSession
        Implements ICadSession

        Private ReadOnly _context As IDocumentContext

        Public Sub New(context As IDocumentContext)
            _context = context
        End Sub

        Public ReadOnly Property Context As IDocumentContext
            Get
                Return _context
            End Get
        End Property

    End Class

End Namespace
