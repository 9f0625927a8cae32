Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.NumberGenerators

''' <summary>
''' Interaction logic for NumberGeneratorsView.xaml for the Number Generators View.
''' </summary>
<Represents(GetType(INumberGeneratorsPresenter))> _
Partial Public Class NumberGeneratorsView
    Implements IView
    
    ''' <summary>
    ''' Stored as DataContext so bindings can see the presenter. Replacing it rebinds every child
    ''' that inherits DataContext.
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
