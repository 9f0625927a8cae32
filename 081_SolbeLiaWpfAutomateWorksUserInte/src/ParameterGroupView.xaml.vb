' Code-behind for the parameter group view. Presenter reads and writes DataContext, so the XAML
' bindings resolve against the presenter.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik.CopySettings.Parameters

<Represents(GetType(IParameterGroupPresenter))> _
Partial Public Class ParameterGroupView
    Implements IView
    
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
