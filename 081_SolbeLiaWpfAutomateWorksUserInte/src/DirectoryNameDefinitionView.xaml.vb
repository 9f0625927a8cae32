Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

''' <summary>
''' Interaction logic for DirectoryNameDefinitionView.xaml for the Directory Name View.
''' </summary>
<Represents(GetType(IDirectoryNameDefinitionPresenter))> _
Partial Public Class DirectoryNameDefinitionView
    Implements IView
    
    ''' <summary>
    ''' DataContext doubles as the presenter store, so ElementList and the other bindings resolve
    ''' against it. No separate field exists.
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
