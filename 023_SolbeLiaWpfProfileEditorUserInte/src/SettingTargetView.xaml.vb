' Keeps its presenter in DataContext, so the IView property and WPF data binding share a single
' value.
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for SettingTargetView.xaml
''' </summary>
<Represents(GetType(SolbeLia.ProfileEditor.SettingVariableTargetEditorPresenter))>
Public Class SettingTargetView : Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' The implicit conversion to IPresenter throws if DataContext holds an object of
            ' another type.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
