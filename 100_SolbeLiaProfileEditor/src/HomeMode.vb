' Defines the home mode. Its constructor passes the application to the base Mode and then builds a
' HomeModePresenter around itself, while Activate and Terminate only defer to the base behaviour.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.Security
Imports SolbeLia.Library.Application

<ModeAttribute()>
Public Class HomeMode
    Inherits Mode

    Private _userInterface As IUserInterface

    Public Sub New(application As IApplication)
        MyBase.New(application)
        Me.Presenter = New HomeModePresenter(Me)
    End Sub


    Public Overrides Sub Activate()
        MyBase.Activate()

    End Sub


    Public Overrides Sub Terminate()
        MyBase.Terminate()

    End Sub


    Public ReadOnly Property UserInterface As IUserInterface
        Get
            Return _userInterface
        End Get
    End Property

End Class
