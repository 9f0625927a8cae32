' Specializes PdmFolderCommandEditor for PdmCheckOutFilesCommand, with the constructor just
' passing the presenter to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmCheckoutFilesCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmCheckOutFilesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
