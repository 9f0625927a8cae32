' Uses PdmCommandEditor directly for PdmGetNextNumberCommand rather than a file or folder editor
' base.
Imports SolbeLia.Interfaces.Cad

Public Class PdmGetNextNumberCommandEditor
    Inherits PdmCommandEditor(Of PdmGetNextNumberCommand)

    Public Sub New(commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)
    End Sub
End Class
