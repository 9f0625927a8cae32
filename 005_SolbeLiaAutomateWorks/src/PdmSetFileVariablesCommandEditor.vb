Imports SolbeLia.Interfaces


''' <summary>
''' Editor model for Cad.PdmSetFileVariablesCommand. All editing behavior comes from the
''' PdmFileCommandEditor base.
''' </summary>
Public Class PdmSetFileVariablesCommandEditor
    Inherits PdmFileCommandEditor(Of Interfaces.Cad.PdmSetFileVariablesCommand)

#Region " Constructor "
    ''' <summary>
    ''' Initializes a new instance of the command editor model.
    ''' </summary>
    ''' <param name="commandPresenter">Owner command presenter.</param>
    Public Sub New(ByVal commandPresenter As CommandPresenter)
        MyBase.New(commandPresenter)

    End Sub
#End Region


End Class
