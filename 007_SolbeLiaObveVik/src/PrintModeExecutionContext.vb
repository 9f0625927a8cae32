Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' What a custom action of a batch profile runs with in print mode: the mode and the item of
    ''' the document being processed.
    ''' </summary>
    Public Class PrintModeExecutionContext
        Inherits CustomActionExecutionContext

        Private ReadOnly _mode As BatchMode
        Private ReadOnly _item As Item

        Friend Sub New(mode As BatchMode, reference As CustomActionReferenceSectionBase, item As Item)
            MyBase.New(reference)
            _mode = mode
            _item = item
        End Sub

        Public Overrides ReadOnly Property Mode As DocumentManagerMode
            Get
                Return _mode
            End Get
        End Property

        Public Overrides ReadOnly Property Selections As IEnumerable(Of Item)
            Get
                Return {_item}
            End Get
        End Property

    End Class

End Namespace
