' Specializes PdmFileCommandEditor for PdmUndoCheckOutFileCommand, with the constructor just
' passing the presenter to the base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmUndoCheckoutFileCommandEditor
    Inherits PdmFileCommandEditor(Of PdmUndoCheckOutFileCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
