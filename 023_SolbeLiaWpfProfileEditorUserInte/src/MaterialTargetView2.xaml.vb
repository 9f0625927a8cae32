' Keeps the view's Presenter in the WPF DataContext, which is the source the markup's bindings
' read from.
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(SolidWorksMaterialDataEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class MaterialTargetView2
    Implements IView

#Region "Properties"

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Child elements inherit the new value.
            DataContext = value
        End Set
    End Property

#End Region 'Properties

End Class
