' Exposes its presenter through DataContext, so the property and data binding share a single
' stored value.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for MaterialTargetView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.SolidWorksMaterialDataEditorPresenter))>
Public Class MaterialTargetView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' If no local value is set, this returns the DataContext inherited from the parent
            ' element.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
