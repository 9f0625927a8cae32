Imports SolbeLia.Library

Namespace SolbeLia.ObveVik

    ''' <summary>
    ''' Leaves the mode of the presenter and returns to the home mode.
    ''' </summary>
    Public Class HomeCommand
        Inherits ModePresenterCommand

        Public Sub New(presenter As ModePresenterBase, Optional canExecute As Boolean = False)
            MyBase.New(presenter)
            MyBase.CanExecute = canExecute
        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            DirectCast(ModePresenter.Mode.Application, Application).ActivateHomeMode()
        End Sub

    End Class

    ''' <summary>
    ''' Lets the user pick a profile file and loads it (Application.OpenProfile).
    ''' </summary>
    Public Class OpenProfileCommand
        Inherits MenuItemPresenterBase

        Private ReadOnly _application As Application

        Public Sub New(application As Application, localizationPath As String)
            MyBase.New(application, localizationPath)
            _application = application
            CanExecute = True
        End Sub

        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
            _application.OpenProfile()
        End Sub

    End Class

End Namespace
