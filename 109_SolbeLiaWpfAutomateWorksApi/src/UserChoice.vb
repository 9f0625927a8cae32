''' <summary>
''' The choice a selection is validated with: the application it is made for and whether it is the
''' user's default choice.
''' </summary>
Public Class UserChoice

    Public Property ApplicationName As String

    Public Property IsDefault As Boolean

    Public Shared Function Create() As UserChoice
        Return New UserChoice()
    End Function

    Public Function ForAutomateWorks() As UserChoice
        ApplicationName = "AutomateWorks"
        Return Me
    End Function

    Public Function WithDefaultChoice() As UserChoice
        IsDefault = True
        Return Me
    End Function

End Class
