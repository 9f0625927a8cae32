' Menu command that is executable from the start; when run, it first performs the base execution
' step and then asks the stored presenter's application to show help.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library

''' <summary>
''' Inherits MenuItemPresenterBase rather than ApplicationMenuItem, so it keeps its own presenter
''' reference for DoExecute.
''' </summary>
Public Class ShowHelpCommand
    Inherits MenuItemPresenterBase

    Public Sub New(parent As IMenuItemPresenter, applicationPresenter As IApplicationPresenter)
        MyBase.New(parent, MenuItemId.ShowHelp)
        ' Enabled at construction, and nothing in this class changes it afterward.
        Me.CanExecute = True
        _applicationPresenter = applicationPresenter
    End Sub

#Region "Properties"

    Public ReadOnly Property ApplicationPresenter As IApplicationPresenter
        Get
            Return _applicationPresenter
        End Get
    End Property

    ''' <summary>
    ''' Set only in the constructor and exposed read-only through ApplicationPresenter.
    ''' </summary>
    Private _applicationPresenter As IApplicationPresenter

#End Region

    Protected Overrides Sub DoExecute(parameter As Object)

        MyBase.DoExecute(parameter)
        ' Runs after the base step.
        _applicationPresenter.Application.ShowHelp()
    End Sub
End Class
