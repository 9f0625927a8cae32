' Contract for building presenters. Initialize takes a directory name, projects are built under a
' parent presenter, and user interfaces are built from a given Assembly.
Imports SolbeLia.Interfaces.Application
Imports System.Reflection

Public Interface IUserInterfacePresenterFactory

    Sub Initialize(userInterfaceDirectoryName As String)
    Function GetAvailableProjects(parentPresenter As Application.IPresenter) As ProjectPresenterCollection
    Function GetAvailableUserInterfaces(assembly As [Assembly], parentPresenter As IPresenter) As UserInterfacePresenterCollection
End Interface
