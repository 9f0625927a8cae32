Imports System.ComponentModel.Composition
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.AutomateWorks

''' <summary>
''' Interaction logic for ProjectView.xaml
''' </summary>
<Represents(GetType(IProjectPresenter))>
Public Class ProjectView
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        Me.InitializeComponent()

    End Sub

    ''' <summary>
    ''' The presenter is kept as DataContext so the XAML bindings resolve against it. The getter
    ''' returns DataContext unchanged.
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
