' Binds the activation dialog view to its presenter through DataContext; TryCast makes Presenter
' return Nothing when DataContext holds anything other than an IPresenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<Represents(GetType(IActivationDialogPresenter))>
Partial Public Class ActivationDialogView
    Inherits UserControl
    Implements IView


    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get

        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
