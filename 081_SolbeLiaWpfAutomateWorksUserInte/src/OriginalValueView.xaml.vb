Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

''' <summary>
''' Interaction logic for OriginalValueView.xaml for the Original Value View.
''' </summary>
<Represents(GetType(IOriginalValuePresenter))> _
Partial Public Class OriginalValueView
    Implements IView
    
    ''' <summary>
    ''' The presenter is the DataContext. If none was set, the getter returns whatever DataContext
    ''' the parent supplies.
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
