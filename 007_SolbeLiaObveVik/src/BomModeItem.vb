Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Makes the mode read and write the variables of the BOM rows (items).
    ''' </summary>
    Public Class BomModeItem
        Inherits InputModeItem

        Public Sub New(presenter As PropertiesModePresenter)
            MyBase.New(presenter, VariableValueSource.Item)
        End Sub

    End Class

End Namespace
