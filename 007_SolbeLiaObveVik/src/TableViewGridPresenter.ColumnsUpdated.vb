Namespace SolbeLia.ObveVik

    Partial Public Class TableViewGridPresenter

        ''' <summary>
        ''' Raised when the grid's columns were built again, so views lay out their columns anew.
        ''' </summary>
        Public Event ColumnsUpdated As EventHandler

        Protected Overridable Sub OnColumnsUpdated(e As EventArgs)
            RaiseEvent ColumnsUpdated(Me, e)
        End Sub

    End Class

End Namespace
