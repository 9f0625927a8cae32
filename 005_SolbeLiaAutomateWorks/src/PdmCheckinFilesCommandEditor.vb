' Closes PdmFolderCommandEditor over PdmCheckInFilesCommand, adding nothing beyond forwarding the
' presenter to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmCheckinFilesCommandEditor
    Inherits PdmFolderCommandEditor(Of PdmCheckInFilesCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub


End Class
