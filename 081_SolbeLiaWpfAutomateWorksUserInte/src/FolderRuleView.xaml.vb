Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.LibraryComponentRules

''' <summary>
''' Interaction logic for FolderRuleView.xaml for the Folder Rule View.
''' </summary>
<Represents(GetType(IFolderRulePresenter))>
Public Class FolderRuleView
    Implements IView

    ''' <summary>
    ''' Setting this makes the presenter the binding source for the whole control, because child
    ''' elements inherit DataContext.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
