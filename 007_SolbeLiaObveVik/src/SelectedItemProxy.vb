Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' The items selected in a mode seen as one variable source; its variables stand for all
    ''' selected items at once.
    ''' </summary>
    Public Class SelectedItemProxy
        Inherits VariableSource

        Public Sub New(mode As DocumentManagerMode)
            MyBase.New(mode)
        End Sub

        Protected Overrides Function CreateVariable(definition As VariableSection, initialValue As String) As VariableProxy
            Return New MultiSelectionVariableProxy(Me, definition, initialValue)
        End Function

    End Class

End Namespace
