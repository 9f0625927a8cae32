' Exposes its presenter through DataContext, so the property and data binding always see the same
' object.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for EpdmVariableView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.EpdmVariableTypeEditorPresenter))>
Public Class EpdmVariableView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Passing Nothing clears the local value, and the view then falls back to any
            ' inherited DataContext.
            DataContext = value
        End Set
    End Property

End Class
