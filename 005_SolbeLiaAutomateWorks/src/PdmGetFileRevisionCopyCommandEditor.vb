' Closes PdmFileCommandEditor over PdmGetFileRevisionCopyCommand, and its only own code forwards
' the presenter to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmGetFileRevisionCopyCommandEditor
    Inherits PdmFileCommandEditor(Of PdmGetFileRevisionCopyCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

    End Class
