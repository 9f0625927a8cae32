' Controller for PrintMode that adds nothing to DocumentManagerController beyond passing on its
' constructor arguments.
Imports SolbeLia.ObveVik.Resources

Public Class PrintController
    Inherits DocumentManagerController


    Friend Sub New(container As ResourceContainer, modeId As String)
        MyBase.New(container, modeId)
    End Sub

End Class
