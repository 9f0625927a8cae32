Imports System.ComponentModel
Imports SolbeLia.Library

Namespace SolbeLia.ObveVik
''' <summary>
''' One radio-button choice on the welcome page, tied to the type of the page it leads to.
''' </summary>
Public Class CreateProfileOptionPresenter
    Inherits PresenterBase
    ''' <summary>
    ''' An instance of WelcomePagePresenter that hosts this option.
    ''' </summary>
    Private _parent As WelcomePagePresenter
    Private _nextPageType As Type
    Friend Sub New(ByVal parent As WelcomePagePresenter, ByVal nextPageType As Type)
        MyBase.New(parent.ServiceContainer)
        _parent = parent
        _nextPageType = nextPageType
    End Sub

    ''' <summary>
    ''' Creates the page that follows the welcome page when this option is selected.
    ''' </summary>
    Public Function CreateNextPage() As WizardPagePresenter
        ' Builds a new page on every call, so state from an earlier visit is not kept; the type
        ' needs a constructor that takes the wizard and the welcome page, or CreateInstance
        ' throws.
        Dim page As ProfileWizardPage = Activator.CreateInstance(_nextPageType, _parent.Parent, _parent)
        Return page
    End Function

    Private _isSelected As Boolean
    Public Property IsSelected As Boolean
        Get
            Return _isSelected
        End Get
        Set(value As Boolean)
            If _isSelected <> value Then
                _isSelected = value
                OnPropertyChanged(New PropertyChangedEventArgs("IsSelected"))
                ' The welcome page rechecks the Next button after every selection change.
                _parent.UpdateState()
            End If
        End Set
    End Property
End Class
End Namespace
