' Closes PdmFolderCommandEditor over PdmSetFolderVariablesCommand, and its only own code forwards
' the presenter to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmSetFolderVariablesCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmSetFolderVariablesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
