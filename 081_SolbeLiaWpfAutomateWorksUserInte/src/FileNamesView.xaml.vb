Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

''' <summary>
''' Interaction logic for FileNamesView.xaml for the File Names View.
''' </summary>
<Represents(GetType(IFileNamesPresenter))> _
Partial Public Class FileNamesView
    Implements IView
    
    ''' <summary>
    ''' The getter casts DataContext at runtime. Any value that isn't an IPresenter, including an
    ''' inherited one, throws InvalidCastException.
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
