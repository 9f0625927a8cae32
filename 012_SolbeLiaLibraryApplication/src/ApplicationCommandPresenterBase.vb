' Links commands to an application. Each constructor passes the application to the base presenter,
' stores it in a WithEvents field and only then calls AddHandlers, so anything that step reaches
' through Application already sees it. Because the field is WithEvents, the application's
' PropertyChanged and PropertyChanging events are routed to two overridable hooks. The hooks are
' empty here, so subclasses react by overriding them. Dispose runs the base disposal, then
' RemoveHandlers, then clears the field.
Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application
''' <summary>
''' A base class for all command presenters that are associated to an application.
''' </summary>
Public Class ApplicationCommandPresenterBase
    Inherits CommandPresenterBase
#Region "Constructors"


    Protected Sub New(application As IApplication)
        MyBase.New(application)
        _application = application
        AddHandlers()
    End Sub

    Protected Sub New(application As IApplication, localizationPath As String)
        MyBase.New(application, localizationPath)
        _application = application
        AddHandlers()
    End Sub

    Protected Sub New(application As IApplication, localizationPath As String, helpTopic As String)
        MyBase.New(application, localizationPath, helpTopic)
        _application = application
        AddHandlers()
    End Sub
#End Region
#Region "Properties"

    Private WithEvents _application As IApplication

#End Region
#Region "Methods"

    Public ReadOnly Property Application As IApplication
        Get
            Return _application
        End Get
    End Property

    ''' <summary>
    ''' The Handles clause stays on this base method and calls it virtually, so an override receives
    ''' the event without needing its own Handles clause.
    ''' </summary>
    Protected Overridable Sub ApplicationPropertyChanged(sender As Object, e As System.ComponentModel.PropertyChangedEventArgs) Handles _application.PropertyChanged

    End Sub

    Protected Overridable Sub ApplicationPropertyChanging(sender As Object, e As System.ComponentModel.PropertyChangingEventArgs) Handles _application.PropertyChanging

    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        MyBase.Dispose(disposing)
        RemoveHandlers()
        ' Assigning Nothing to a WithEvents field detaches both Handles hooks, so no further
        ' application events reach this presenter.
        _application = Nothing
    End Sub
#End Region

End Class
End Namespace
