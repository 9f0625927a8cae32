Imports SolbeLia.Wpf.AutomateWorks.Api

''' <summary>
''' The command manager of an AutomateWorks application.
''' </summary>
Public Class CommandManager
End Class

''' <summary>
''' Validates the objects the user selects in the CAD system, with the choice the user made by
''' default, for the assembly that hosts the application.
''' </summary>
Public Class SelectionValidationManager

    Private ReadOnly _userChoice As UserChoice
    Private ReadOnly _assemblyName As String

    Public Sub New(userChoice As UserChoice, assemblyName As String)
        _userChoice = userChoice
        _assemblyName = assemblyName
    End Sub

    Public ReadOnly Property UserChoice As UserChoice
        Get
            Return _userChoice
        End Get
    End Property

    Public ReadOnly Property AssemblyName As String
        Get
            Return _assemblyName
        End Get
    End Property

End Class

''' <summary>
''' Keeps the selection settings of the application.
''' </summary>
Public Class SelectionSettingsManager
End Class

''' <summary>
''' Creates the modeless dialogs of the application.
''' </summary>
Public Class ModelessDialogFactory
End Class
