Imports SolbeLia.ObveVik.Activities.Api

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Makes the mode read and write the variables of the configuration.
    ''' </summary>
    Public Class ConfigurationModeItem
        Inherits InputModeItem

        Public Sub New(presenter As PropertiesModePresenter)
            MyBase.New(presenter, VariableValueSource.Configuration)
        End Sub

    End Class

End Namespace
