' Binds PdmFileCommandEditor to PdmGetFileVersionCopyCommand, passing the presenter directly to
' the base constructor without other setup.
Imports SolbeLia.Interfaces.Cad

Public Class PdmGetFileVersionCopyCommandEditor
    Inherits PdmFileCommandEditor(Of PdmGetFileVersionCopyCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
