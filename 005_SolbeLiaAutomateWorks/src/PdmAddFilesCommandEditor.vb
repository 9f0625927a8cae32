' Binds PdmFolderCommandEditor to PdmAddFilesCommand, handing the presenter unchanged to the base
' constructor.
Imports SolbeLia.Interfaces.Cad

Public Class PdmAddFilesCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmAddFilesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
