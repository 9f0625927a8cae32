' Stands in for SolidWorks.Interop.swcommands (SolidWorks API): the command ids that the host passes to
' CommandOpenPreNotify and that ModelDocExtension.RunCommand takes. The code names them by number; the one
' member here is the Save As command that the code runs by its id.
Namespace SolidWorks.Interop.swcommands

    Public Enum swCommands_e
        swCommands_SaveAs = 620
    End Enum

End Namespace
