Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.FileNames

''' <summary>
''' Interaction logic for FileNameDefinitionView.xaml for the File Name View.
''' </summary>
<Represents(GetType(IFileNameDefinitionPresenter))> _
Partial Public Class FileNameDefinitionView
    Implements IView

    ''' <summary>
    ''' Assigning the presenter to DataContext makes it the binding source for ElementList and the
    ''' rest of this view.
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
