' Hosts the preview of a user interface section as a WPF control marked for the section presenter
' under "Preview"; the presenter is stored as its DataContext.
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for UserInterfacePreview.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.UserInterfaceSectionPresenter), "Preview")>
Public Class UserInterfacePreview : Inherits UserControl : Implements IView


    ''' <summary>
    ''' Gets/Sets the presenter
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting DataContext makes the XAML bindings resolve against this presenter.
            DataContext = value
        End Set
    End Property

End Class
