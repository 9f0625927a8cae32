Imports System.Runtime.InteropServices
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library
Imports SolbeLia.Library.Application
Imports SolbeLia.SolidWorks.AddIn
Imports SolidWorksTools

''' <summary>
''' A small add-in over AddinBase, as ObveVik and AutomateWorks derive theirs: its application shows
''' one menu with one command, and the host calls that command's callbacks by name.
''' </summary>
<CLSCompliant(False)>
<ComVisible(True)>
<Guid("f4db3c14-716b-48ec-a510-b18eefe464fd")>
<SwAddin(Description:="Add-in of the tests", LoadAtStartup:=True, Title:="Test add-in")>
Public Class TestAddin
    Inherits AddinBase

    Public Property Minimum As Version = New Version(19, 0)
    Public Property Maximum As Version
    Public ReadOnly Property Exceptions As New List(Of Exception)
    Public Property Terminated As Boolean

    Public Overridable Sub TestAddIn_Export_Invoke()
        InvokeCommand(NameOf(TestAddIn_Export_Invoke))
    End Sub

    Public Overridable Function TestAddIn_Export_Enable() As Integer
        Return CommandManager.GetCommandState(NameOf(TestAddIn_Export_Enable))
    End Function

    Public Shadows ReadOnly Property Application As TestApplication
        Get
            Return CType(MyBase.Application, TestApplication)
        End Get
    End Property

    Protected Overrides Function CreateApplication() As IApplication
        Return New TestApplication(Me)
    End Function

    Protected Overrides Function GetSolidWorksMinimumSupportedVersion() As Version
        Return Minimum
    End Function

    Protected Overrides Function GetSolidWorksMaximumSupportedVersion() As Version
        Return Maximum
    End Function

    Protected Overrides Sub HandleException(ex As Exception)
        Exceptions.Add(ex)
    End Sub

    Protected Overrides Function GetCommandManagerBaseId() As Integer
        Return 500
    End Function

    Protected Overrides Function GetPartnerEntitlement() As String
        Return String.Empty
    End Function

    Public Overrides Sub OnApplicationTerminated()
        MyBase.OnApplicationTerminated()
        Terminated = True
    End Sub

End Class

''' <summary>
''' The add-in's application: its presenter holds the menu; the WPF main window does not run under
''' Mono, so it has none.
''' </summary>
Public Class TestApplication
    Inherits ApplicationBase

    Public Sub New(host As IApplicationHost)
        MyBase.New(host)
    End Sub

    Public ReadOnly Property Export As TestCommand
        Get
            Return CType(Presenter.ApplicationMenu.Children(0), TestCommand)
        End Get
    End Property

    Protected Overrides Function CreatePresenter() As IApplicationPresenter
        Return New TestApplicationPresenter(Me)
    End Function

    Protected Overrides Function CreateMainUserInterface() As IUserInterface
        Return Nothing
    End Function

End Class

Public Class TestApplicationPresenter
    Inherits PresenterBase
    Implements IApplicationPresenter

    Private ReadOnly _application As IApplication
    Private ReadOnly _applicationMenu As MenuItemPresenterBase

    Public Sub New(application As IApplication)
        MyBase.New(application)
        _application = application
        _applicationMenu = New MenuItemPresenterBase(application, "TestAddIn")
        _applicationMenu.Children.Add(New TestCommand(_applicationMenu, "TestAddIn.Export", "Export"))
    End Sub

    Public ReadOnly Property Application As IApplication Implements IApplicationPresenter.Application
        Get
            Return _application
        End Get
    End Property

    Public ReadOnly Property ApplicationMenu As IMenuItemPresenter Implements IApplicationPresenter.ApplicationMenu
        Get
            Return _applicationMenu
        End Get
    End Property

    Public ReadOnly Property QuickAccessMenu As IMenuItemPresenter Implements IApplicationPresenter.QuickAccessMenu
    Public ReadOnly Property CommandTabs As IMenuItemPresenter Implements IApplicationPresenter.CommandTabs
    Public ReadOnly Property ActiveModePresenter As IPresenter Implements IApplicationPresenter.ActiveModePresenter
End Class

''' <summary>
''' A command that counts its runs; as a custom command it also goes into the context menu.
''' </summary>
Public Class TestCommand
    Inherits MenuItemPresenterBase
    Implements ICustomCommand

    Private ReadOnly _id As String

    Public Sub New(parent As IMenuItemPresenter, localizationPath As String, id As String)
        MyBase.New(parent, localizationPath)
        _id = id
        CanExecute = True
    End Sub

    Public Property Runs As Integer

    Public ReadOnly Property Id As String Implements ICustomCommand.Id
        Get
            Return _id
        End Get
    End Property

    Protected Overrides Sub DoExecute(parameter As Object)
        Runs += 1
        MyBase.DoExecute(parameter)
    End Sub

End Class
