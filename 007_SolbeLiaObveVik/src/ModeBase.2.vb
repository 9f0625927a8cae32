Imports System.Windows
Imports SolbeLia.ObveVik.Settings
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Library.Application
Imports SolbeLia.Library.Common
Namespace SolbeLia.ObveVik

''' <summary>
''' Base class for all the ObveVik mode.
''' </summary>
''' <remarks>This class is abstract, intended to be the base class for your mode class. The base implementation will handle some initialization operations you will
''' want to do in you mode, such as wiring events through global mediator or initializing the default navigation.</remarks>
<Command("Presenters.MainPresenter.Resources.HomePresenter.CloseSelectedTabCommand.Title", "Presenters.MainPresenter.Resources.HomePresenter.CloseSelectedTabCommand.Description", "Assets/Images/refresh.png")>
Partial Public MustInherit Class ModeBase

#Region "Members"

    Private _settings As ObveVikSettings

#End Region

    ''' <summary>
    ''' AddHandler does not deduplicate, so each call without a matching UnbindEvents adds another
    ''' copy of every handler.
    ''' </summary>
    Friend Sub BindEvents()
        AddHandler GlobalMediator.DocumentModeActivated, AddressOf GlobalMediator_DocumentActivated
        AddHandler GlobalMediator.SelectedNavigationPageChanged, AddressOf OnSelectedNavigationPageChanged

        ' Without an Application, only the mediator events are wired and the command line
        ' subscription is skipped.
        If Application IsNot Nothing Then
            Dim act = Application.GetService(Of IApplicationCommandLine)
            If act IsNot Nothing Then
                AddHandler act.InitialProfileSelected, AddressOf OnInitialProfileSelected
            End If
        End If
    End Sub

    ''' <summary>
    ''' The command line service is looked up again here. If it returns a different instance than at
    ''' bind time, the earlier handler stays attached.
    ''' </summary>
    Friend Sub UnbindEvents()
        RemoveHandler GlobalMediator.DocumentModeActivated, AddressOf GlobalMediator_DocumentActivated
        RemoveHandler GlobalMediator.SelectedNavigationPageChanged, AddressOf OnSelectedNavigationPageChanged

        If Application IsNot Nothing Then
            Dim act = Application.GetService(Of IApplicationCommandLine)
            If act IsNot Nothing Then
                RemoveHandler act.InitialProfileSelected, AddressOf OnInitialProfileSelected
            End If
        End If
    End Sub

End Class
End Namespace
