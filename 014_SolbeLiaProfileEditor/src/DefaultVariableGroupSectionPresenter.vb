Imports SolbeLia.ObveVik

''' <summary>
''' The default variable group.
''' </summary>
Public Class DefaultVariableGroupSectionPresenter
    Inherits VariableGroupSectionPresenter(Of DefaultVariableGroupSection)

    Public Sub New(serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer, section As DefaultVariableGroupSection)
        MyBase.New(serviceContainer, section)
    End Sub

End Class
