Imports SolbeLia.Interfaces.Application

''' <summary>
''' Holds the running application, whose settings the editor reads.
''' </summary>
Public NotInheritable Class SettingsProvider

    Private Sub New()
    End Sub

    Public Shared Property Application As IApplication

End Class
