' Shows the profile wizard as a modal window, and offers two small presenters used elsewhere in
' the editor. ProfileWizard.Show gets a window from the UI factory and a view for a new
' ProfileWizardPresenter. It restores the window size and position saved in the settings, then
' waits for the window to close. The profile is saved only on a positive result, but the window
' size and position are saved either way. Close passes the result to that same window, so it needs
' Show to have run first.
Imports System.ComponentModel
Imports SolbeLia.Interfaces.Application


Namespace SolbeLia.ObveVik
    Public Class ProfileWizard
        Implements IWizardContainer

        Private _app As Application

        ''' <summary>
        ''' The same list instance is passed to the presenter in Show, so entries added through
        ''' PropertiesToAdd before Show reach the wizard.
        ''' </summary>
        Private ReadOnly _propertiesToAdd As List(Of String) = New List(Of String)


        Public Sub New(app As Application)
            _app = app
        End Sub

        Public ReadOnly Property PropertiesToAdd As List(Of String)
            Get
                Return _propertiesToAdd
            End Get
        End Property

        Public ReadOnly Property UserInterface As IUserInterface
            Get
                Return _ui
            End Get
        End Property

        Public ReadOnly Property Wizardpresenter As ProfileWizardPresenter
            Get
                Return _presenter
            End Get
        End Property

        Private _ui As IUserInterface
        Private _presenter As ProfileWizardPresenter
        Public Sub Show()
            Dim userInterfaceFactory = _app.GetService(Of IUserInterfaceFactory)()
            _ui = userInterfaceFactory.CreateUserInterface(UserInterfaceType.Window)
            ' Application here is this class's own property (the app passed to the constructor),
            ' not the namespace.
            _presenter = New ProfileWizardPresenter(Application, Me, _app.Profile, _propertiesToAdd)
            Dim viewFactory = _app.GetService(Of IViewFactory)()
            _ui.View = viewFactory.CreateView(_presenter)

            ' The saved size and position are used only when they are positive; otherwise the
            ' window keeps the size the factory gave it.
            With _app.Settings
                If .ProfileWizardWidth > 0 And .ProfileWizardHeight > 0 And .ProfileWizardWidth > 0 _
                    And .ProfileWizardWidth > 0 Then
                    _ui.Width = .ProfileWizardWidth
                    _ui.Height = .ProfileWizardHeight
                    _ui.Top = .ProfileWizardTop
                    _ui.Left = .ProfileWizardLeft
                End If
                Dim result = _ui.Show(True)
                If result Then
                    ' The profile is saved only when Show returns True.
                    _app.Profile.Save()
                End If

                ' The window size and position are written back whatever Show returned, so a
                ' cancelled wizard still reopens where it was left.
                .ProfileWizardWidth = _ui.Width
                .ProfileWizardHeight = _ui.Height
                .ProfileWizardTop = _ui.Top
                .ProfileWizardLeft = _ui.Left

            End With

        End Sub


        Public Sub Close(applyChanges As Boolean) Implements IWizardContainer.Close
            ' _ui is assigned only in Show, so calling this before Show fails.
            _ui.Close(applyChanges)
        End Sub
        Public ReadOnly Property Application As Application Implements IWizardContainer.Application
            Get
                Return _app
            End Get
        End Property
    End Class

    Public Class DrawingSelectionPresenter
        Inherits Library.PresenterBase

        Private _documentPresenter As DocumentPresenter
        Private _isSelected As Boolean


        Friend Sub New(document As DocumentPresenter, isSelected As Boolean)
            MyBase.New(document.ServiceContainer)
            _documentPresenter = document
            _isSelected = isSelected
        End Sub

        Public Property IsSelected As Boolean
            Get
                Return _isSelected
            End Get
            Set(value As Boolean)
                ' PropertyChanged is raised only when the value actually changes, so setting the
                ' same value twice does not notify the views.
                If value <> _isSelected Then
                    _isSelected = value
                    OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
                End If
            End Set
        End Property

        Public ReadOnly Property DocumentPresenter As DocumentPresenter
            Get
                Return _documentPresenter
            End Get
        End Property
    End Class


    Public Class ReadDocumentStructureCommand
        Inherits DocumentManagerModeCommand

        ''' <summary>
        ''' The command starts disabled unless the caller passes True.
        ''' </summary>
        Friend Sub New(presenter As DocumentManagerModePresenter, Optional canExecute As Boolean = False)
            MyBase.New(presenter)
            MyBase.CanExecute = canExecute
        End Sub

        ''' <summary>
        ''' Adds nothing to the base behaviour; the execution is handled entirely by
        ''' DocumentManagerModeCommand.
        ''' </summary>
        Protected Overrides Sub DoExecute(parameter As Object)
            MyBase.DoExecute(parameter)
        End Sub
    End Class
End Namespace
