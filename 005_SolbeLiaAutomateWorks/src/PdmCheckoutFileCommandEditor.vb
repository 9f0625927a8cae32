' Specializes PdmFileCommandEditor for PdmCheckOutFileCommand, passing the presenter straight
' through to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmCheckoutFileCommandEditor
    Inherits PdmFileCommandEditor(Of PdmCheckOutFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub

End Class
