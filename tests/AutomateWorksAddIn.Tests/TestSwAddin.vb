Imports SolbeLia.Interfaces.Application

''' <summary>
''' The AutomateWorks add-in as SolidWorks loads it, less what needs WPF: its screens (the add-in's screen factory is
''' not offered, so the task pane and dialogs are not made) and the message box that shows a failure (kept here).
''' </summary>
Public Class TestSwAddin
    Inherits SolbeLia.AutomateWorks.SolidWorksAddin.SwAddin

    Public Property Failure As Exception

    Protected Overrides Sub HandleException(ex As Exception)
        Failure = ex
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        If GetType(T) Is GetType(IUserInterfaceFactory) Then Return Nothing
        Return MyBase.GetService(Of T)()
    End Function

End Class
