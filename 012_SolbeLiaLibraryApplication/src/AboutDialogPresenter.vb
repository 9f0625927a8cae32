Imports SolbeLia.Interfaces.Application

Namespace SolbeLia.Library.Application

    ''' <summary>
    ''' The About dialog of an application: product, version, copyright, company and description
    ''' of the application's assembly, with the commands the dialog offers.
    ''' </summary>
    Public Class AboutDialogPresenter
        Inherits PresenterBase
        Implements IAboutDialogPresenter

        Private ReadOnly _info As Microsoft.VisualBasic.ApplicationServices.AssemblyInfo
        Private ReadOnly _closeCommand As ICommandPresenter
        Private ReadOnly _showReleaseNotesCommand As ICommandPresenter

        Public Sub New(application As IApplication, closeCommand As ICommandPresenter, showReleaseNotesCommand As ICommandPresenter)
            MyBase.New(application)
            _info = New Microsoft.VisualBasic.ApplicationServices.AssemblyInfo(application.GetType().Assembly)
            _closeCommand = closeCommand
            _showReleaseNotesCommand = showReleaseNotesCommand
        End Sub

        Public ReadOnly Property ProductName As String Implements IAboutDialogPresenter.ProductName
            Get
                Return _info.ProductName
            End Get
        End Property

        Public ReadOnly Property Version As Version Implements IAboutDialogPresenter.Version
            Get
                Return _info.Version
            End Get
        End Property

        Public ReadOnly Property Copyright As String Implements IAboutDialogPresenter.Copyright
            Get
                Return _info.Copyright
            End Get
        End Property

        Public ReadOnly Property CompanyName As String Implements IAboutDialogPresenter.CompanyName
            Get
                Return _info.CompanyName
            End Get
        End Property

        Public ReadOnly Property Description As String Implements IAboutDialogPresenter.Description
            Get
                Return _info.Description
            End Get
        End Property

        Public ReadOnly Property ShowReleaseNotesCommand As ICommandPresenter Implements IAboutDialogPresenter.ShowReleaseNotesCommand
            Get
                Return _showReleaseNotesCommand
            End Get
        End Property

        Public ReadOnly Property CloseCommand As ICommandPresenter Implements IAboutDialogPresenter.CloseCommand
            Get
                Return _closeCommand
            End Get
        End Property

    End Class

End Namespace
