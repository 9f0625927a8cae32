Imports SolbeLia.Interfaces.Application

''' <summary>
''' The mode the add-in and the stand-alone program start in.
''' </summary>
<Mode>
Public Class AutomateWorksHomeMode
    Inherits HomeMode

    Public Sub New(application As AutomateWorksApplication)
        MyBase.New(application)
        Presenter = New AutomateWorksHomeModePresenter(Me)
    End Sub

    Public Overrides Function GetService(Of T As Class)() As T
        Return Application.GetService(Of T)()
    End Function

End Class

Public Class AutomateWorksHomeModePresenter
    Inherits HomeModePresenter

    Friend Sub New(mode As AutomateWorksHomeMode)
        MyBase.New(mode)
    End Sub

End Class
