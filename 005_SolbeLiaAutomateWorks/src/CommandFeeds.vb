''' <summary>
''' Five feed classes each report one stage of a command's life: created, executing, executed,
''' completed or failed. They differ only in the message text and trace level they pass, with the
''' source and command, to the CommandFeed base.
''' </summary>
Public Class CommandCreatedFeed
    Inherits CommandFeed

    Friend Sub New(source As Object, info As SolbeLia.Interfaces.Cad.Command)
        ' info.ToString() is evaluated before the base constructor runs, so a Nothing command
        ' raises NullReferenceException here.
        MyBase.New(String.Format("Created new command {0}", info.ToString()), source, info, System.Diagnostics.TraceLevel.Info)
    End Sub

End Class
Public Class CommandExecutingFeed
    Inherits CommandFeed

    Friend Sub New(source As Object, info As SolbeLia.Interfaces.Cad.Command)
        MyBase.New(String.Format("Executing command {0}", info.ToString()), source, info, System.Diagnostics.TraceLevel.Info)
    End Sub


End Class

Public Class CommandExecutedFeed
    Inherits CommandFeed

    Friend Sub New(source As Object, info As SolbeLia.Interfaces.Cad.Command)
        MyBase.New(String.Format("Executed command {0}", info.ToString()), source, info, System.Diagnostics.TraceLevel.Info)
    End Sub
End Class

Public Class CommandCompletedFeed
    Inherits CommandFeed

    Friend Sub New(source As Object, info As SolbeLia.Interfaces.Cad.Command)
        MyBase.New(String.Format("Completed command {0}", info.ToString()), source, info, System.Diagnostics.TraceLevel.Info)
    End Sub
End Class

Public Class CommandFailedFeed
    Inherits CommandFeed

    Friend Sub New(source As Object, info As SolbeLia.Interfaces.Cad.Command)
        ' Only this failure feed uses TraceLevel.Error; the other four use Info, so filtering by
        ' level separates failures from progress.
        MyBase.New(String.Format("Executing command {0} failed.", info.ToString()), source, info, System.Diagnostics.TraceLevel.Error)
    End Sub
End Class
