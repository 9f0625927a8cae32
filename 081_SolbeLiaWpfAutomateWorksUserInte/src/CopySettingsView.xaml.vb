Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings

''' <summary>
''' Interaction logic for CopySettingsView.xaml for the Copy Settings User Interface.
''' </summary>
<Represents(GetType(ICopySettingsPresenter))> _
Partial Public Class EditCopySettingsView
    Implements IView
    
    ''' <summary>
    ''' Kept in DataContext for binding. The getter casts at runtime, so a DataContext that isn't an
    ''' IPresenter throws InvalidCastException.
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
