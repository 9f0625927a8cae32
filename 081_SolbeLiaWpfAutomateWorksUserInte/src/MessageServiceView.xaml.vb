' View bound to IMessageService through the Represents attribute; its presenter is held only as
' DataContext, so setting Presenter rebinds the XAML against the new object.
Imports System.ComponentModel.Composition
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

''' <summary>
''' Interaction logic for MessageServiceView.xaml
''' </summary>
<Represents(GetType(IMessageService))>
Public Class MessageServiceView
    Implements IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

End Class
