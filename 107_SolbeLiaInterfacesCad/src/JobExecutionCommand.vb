''' <summary>
''' Common base of the cleanup, start-up, shut-down and add-in commands. It adds nothing to
''' Command.
''' </summary>
Public MustInherit Class JobExecutionCommand
    Inherits Command

    Protected Sub New()
        MyBase.New()
    End Sub

End Class
