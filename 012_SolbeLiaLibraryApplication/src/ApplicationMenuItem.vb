Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Security

Namespace SolbeLia.Library.Application
''' <summary>
''' Base class for all menu items that need to have access to the core object of an application.
''' </summary>
Public Class ApplicationMenuItem
    Inherits MenuItemPresenterBase


#Region "Constructors"

    ''' <summary>
    ''' UpdateState runs inside this base constructor, before any derived constructor body.
    ''' Overrides must not rely on fields that a derived class sets.
    ''' </summary>
    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)

        MyBase.New(parent)

        ' Set up the application presenter that will be used
        ' during the life of this command
        _applicationPresenter = applicationPresenter

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Be notified when a property change occurs
        ' in the application
        AddHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        ' The application raises PropertyChanged too; both interfaces inherit INotifyPropertyChanged.
        AddHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged

        ' Set up the initial state of the menu
        UpdateState()

    End Sub

    ''' <summary>
    ''' This overload hands the application itself, not a parent item, to the base.
    ''' </summary>
    Public Sub New(applicationPresenter As IApplicationPresenter, localizationPath As String)

        MyBase.New(applicationPresenter.Application, localizationPath)

        ' Set up the application presenter that will be used
        ' during the life of this command
        _applicationPresenter = applicationPresenter

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Be notified when a property change occurs
        ' in the application
        AddHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        AddHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged

        ' Set up the initial state of the menu
        UpdateState()

    End Sub

    Public Sub New(
        parent As IMenuItemPresenter,
        applicationPresenter As IApplicationPresenter,
        localizationPath As String)

        MyBase.New(parent, localizationPath)

        ' Set up the application presenter that will be used
        ' during the life of this command
        _applicationPresenter = applicationPresenter

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Be notified when a property change occurs
        ' in the application
        AddHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        AddHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged

        ' Set up the initial state of the menu
        UpdateState()

    End Sub

    Public Sub New(applicationPresenter As IApplicationPresenter, localizationPath As String, helpTopic As String)

        MyBase.New(applicationPresenter.Application, localizationPath, helpTopic)

        ' Set up the application presenter that will be used
        ' during the life of this command
        _applicationPresenter = applicationPresenter

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Be notified when a property change occurs
        ' in the application
        AddHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        AddHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged

        ' Set up the initial state of the menu
        UpdateState()

    End Sub

    Public Sub New(
        parent As IMenuItemPresenter,
        applicationPresenter As IApplicationPresenter,
        localizationPath As String,
        helpTopic As String)

        MyBase.New(parent, localizationPath, helpTopic)

        ' Set up the application presenter that will be used
        ' during the life of this command
        _applicationPresenter = applicationPresenter

        ' Set up the license that will be required before
        ' dependency is 
        _license = applicationPresenter.Application.License

        ' Be notified when a property change occurs
        ' in the application
        AddHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        AddHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged

        ' Set up the initial state of the menu
        UpdateState()


    End Sub
#End Region
#Region "Properties"

    Private _applicationPresenter As IApplicationPresenter

    ''' <summary>
    ''' Gets the instance of the application presenter that can be used
    ''' during the execution of the MenuItemPresenter.
    ''' </summary>
    Public ReadOnly Property ApplicationPresenter As IApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property
    ''' <summary>
    ''' Gets called when a property change occurs inside the Application Decorator.
    ''' </summary>
    Protected Overridable Sub OnApplicationPresenterPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    End Sub
    ''' <summary>
    ''' Gets called when a property change occurs inside the application object.
    ''' </summary>
    Protected Overridable Sub OnApplicationPropertyChanged(sender As Object, e As PropertyChangedEventArgs)

    End Sub

    ''' <summary>
    ''' Captured once at construction. A licence object assigned to the application later is not
    ''' reflected here.
    ''' </summary>
    Private _license As ILicense

    Public ReadOnly Property License As ILicense
        Get
            Return _license
        End Get
    End Property
#End Region
#Region "Methods"

    ''' <summary>
    ''' Empty hook, called last in every constructor. Override it to compute the initial enabled or
    ''' checked state.
    ''' </summary>
    Protected Overridable Sub UpdateState()

    End Sub

    ''' <summary>
    ''' Handlers are detached through _applicationPresenter, so they must be removed before that
    ''' field is cleared. The same delegates as in the constructors must be passed for RemoveHandler
    ''' to match.
    ''' </summary>
    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        _license = Nothing
        RemoveHandler _applicationPresenter.PropertyChanged,
            AddressOf OnApplicationPresenterPropertyChanged
        RemoveHandler _applicationPresenter.Application.PropertyChanged,
                                AddressOf OnApplicationPropertyChanged
        _applicationPresenter = Nothing
    End Sub

#End Region

End Class
End Namespace
