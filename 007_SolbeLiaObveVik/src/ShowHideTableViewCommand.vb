' Command built on a service container whose availability check and execution both defer unchanged
' to CommandPresenterBase, adding no behavior of its own.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
Public Class ShowHideTableViewCommand
    Inherits CommandPresenterBase

#Region "Constructors"
    ''' <summary>
    ''' The container is handed to the base class untouched.
    ''' </summary>
    Public Sub New(ByVal serviceContainer As Global.SolbeLia.Interfaces.Application.IServiceContainer)
        MyBase.New(serviceContainer)
    End Sub
#End Region

#Region "Methods"
    Protected Overrides Function VerifyCanExecute(ByVal parameter As Object) As Boolean
        Return MyBase.VerifyCanExecute(parameter)
    End Function

    Protected Overrides Sub DoExecute(ByVal parameter As Object)
        MyBase.DoExecute(parameter)
    End Sub
#End Region
End Class
End Namespace
