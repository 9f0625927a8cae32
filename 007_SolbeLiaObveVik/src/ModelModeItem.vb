Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Makes the mode read and write the variables of the model.
    ''' </summary>
    Public Class ModelModeItem
        Inherits InputModeItem

        Public Sub New(presenter As PropertiesModePresenter)
            MyBase.New(presenter, VariableValueSource.Model)
        End Sub

    End Class

End Namespace
