' View chosen for IExceptionDialogPresenter; its Presenter getter uses TryCast, so a DataContext
' that is not an IPresenter reads back as Nothing instead of throwing.
Imports System.ComponentModel.Composition
Imports SolbeLia.Interfaces.Application

''' <summary>
''' Interaction logic for ExceptionDialogView.xaml
''' </summary>
<Represents(GetType(IExceptionDialogPresenter))>
Public Class ExceptionDialogView
    Implements IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return TryCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
