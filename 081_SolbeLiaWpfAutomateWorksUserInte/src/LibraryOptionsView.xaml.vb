Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.GeneralSettings

''' <summary>
''' Interaction logic for LibraryOptionsView.xaml for the Library Options View.
''' </summary>
<Represents(GetType(IGeneralSettingsPresenter))> _
Partial Public Class GeneralSettingsView
    Implements IView
    
    ''' <summary>
    ''' DataContext holds the presenter for binding. The getter's runtime cast throws if it holds
    ''' anything else.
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
