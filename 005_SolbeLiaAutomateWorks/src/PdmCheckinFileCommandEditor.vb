' Binds PdmFileCommandEditor to PdmCheckInFileCommand and only forwards the given presenter to the
' base constructor.
Imports SolbeLia.Interfaces.Cad
Imports System.Windows.Forms

Public Class PdmCheckinFileCommandEditor
    Inherits PdmFileCommandEditor(Of PdmCheckInFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub


End Class
