Imports System.ComponentModel
Imports System.Collections.Generic
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' The first wizard page, where the user chooses how to create the profile; it has no previous
''' page.
''' </summary>
Public Class WelcomePagePresenter
    Inherits ProfileWizardPage

    Friend Sub New(ByVal parent As ProfileWizardPresenter)
        MyBase.New(parent, Nothing)
    End Sub

    Public Overrides Function GetNextPage(ByVal previousPage As WizardPagePresenter) As WizardPagePresenter
        'Determine the selected option (user must select at least one, otherwise NEXT button is disabled):
        For Each o As CreateProfileOptionPresenter In _options 'Only one radio button on the Welcome page can be selected
            If o.IsSelected Then
                Return o.CreateNextPage
            End If
        Next
        ' A caller must handle Nothing, which means no option was selected.
        Return Nothing
    End Function

    ''' <summary>
    ''' Available options that can be selected on this page.
    ''' </summary>
    Private _options As New List(Of CreateProfileOptionPresenter)
    Private _useExistingModelsOption As CreateProfileOptionPresenter
    Private _generateSampleProfileOption As CreateProfileOptionPresenter

    ''' <summary>
    ''' Available options that the user might choose to create a new profile.
    ''' Each option will be presented as an individual radio button.
    ''' Only one radio button can be selected at a time.
    ''' </summary>
    ReadOnly Property UseExistingModelsOption As CreateProfileOptionPresenter
        Get
            Return _useExistingModelsOption
        End Get
    End Property
    ReadOnly Property GenerateSampleProfileOption As CreateProfileOptionPresenter
        Get
            Return _generateSampleProfileOption
        End Get
    End Property

    ''' <summary>
    ''' Override ProfileWizardPage.UpdateState to change the state of the NEXT button as different options are selected.
    ''' </summary>
    Public Overrides Sub UpdateState()
        MyBase.UpdateState()
        ' This only ever enables Next; deselecting every option does not disable it here.
        For Each o As CreateProfileOptionPresenter In _options
            If o.IsSelected Then
                'Enable the NEXT button if at least one of the radio buttons is selected.
                Parent.ShowNextPageCommand.CanExecute = True
                Return
            End If
        Next
    End Sub

    Public Overrides Sub Activate()
        MyBase.Activate()
        ' Each option holds the page type that CreateNextPage builds when that option is chosen.
        _useExistingModelsOption = New CreateProfileOptionPresenter(Me, GetType(UseExistingModelsPage))
        _generateSampleProfileOption = New CreateProfileOptionPresenter(Me, GetType(GenerateSampleProfilePage))
        _options.Add(_useExistingModelsOption)
        _options.Add(_generateSampleProfileOption)
        'Disable the NEXT button (until a radio button is selected on the page):
        Parent.ShowNextPageCommand.CanExecute = False
        'Enable the CANCEL button:
        Parent.CancelCommand.CanExecute = True
    End Sub
End Class
End Namespace
