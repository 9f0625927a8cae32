Imports SolbeLia.Interfaces


''' <summary>
''' Editor model for Cad.PdmLoginCommand. All editing behavior comes from the PdmCommandEditor base.
''' </summary>
Public Class PdmLoginCommandEditor
    Inherits PdmCommandEditor(Of Interfaces.Cad.PdmLoginCommand)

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
