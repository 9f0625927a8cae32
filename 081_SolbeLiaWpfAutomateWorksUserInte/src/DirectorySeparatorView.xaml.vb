Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

''' <summary>
''' Interaction logic for DirectorySeparatorView.xaml for the Directory Separator View.
''' </summary>
<Represents(GetType(IDirectorySeparatorPresenter))> _
Partial Public Class DirectorySeparatorView
    Implements IView
    
    ''' <summary>
    ''' Presenter and DataContext are the same value, so changing either rebinds the view. Reading
    ''' before assignment yields the inherited DataContext.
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
