Imports System.Threading.Tasks

Namespace SolbeLia.ObveVik

    Partial Public MustInherit Class ModeBase

        ''' <summary>
        ''' Reports an error of the mode. The base does nothing; document manager modes show it as a
        ''' notification.
        ''' </summary>
        Protected Overridable Function OnError(newError As Exception) As Task
            Return Task.FromResult(0)
        End Function

        ''' <summary>
        ''' A file was dropped on the mode's view. The base ignores it.
        ''' </summary>
        Protected Overridable Function OnFileDrop(fileName As String) As Task
            Return Task.FromResult(0)
        End Function

    End Class

End Namespace
