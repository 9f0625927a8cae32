' Binds PdmFileCommandEditor to PdmGetFileVariablesCommand, passing the presenter directly to the
' base constructor without other setup.
Imports SolbeLia.Interfaces.Cad

Public Class PdmGetFileVariablesCommandEditor
    Inherits PdmFileCommandEditor(Of PdmGetFileVariablesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
