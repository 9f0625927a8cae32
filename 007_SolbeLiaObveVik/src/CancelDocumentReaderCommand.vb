' Wraps a mode presenter in a command whose execution adds nothing and defers entirely to the base
' command.
Namespace SolbeLia.ObveVik
Public Class CancelDocumentReaderCommand
    Inherits ModePresenterCommand

#Region "Constructors"
    Friend Sub New(ByVal presenter As ModePresenterBase, Optional ByVal canExecute As Boolean = False)
        MyBase.New(presenter)
        ' The command starts unable to execute unless the caller passes True.
        Me.CanExecute = canExecute
    End Sub
#End Region

#Region "Methods"
    Protected Overrides Sub DoExecute(parameter As Object)
        MyBase.DoExecute(parameter)
    End Sub
#End Region
End Class
End Namespace
