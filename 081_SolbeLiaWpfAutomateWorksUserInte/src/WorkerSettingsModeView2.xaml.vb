Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.AutomateWorks
Imports SolbeLia.Interfaces.Application
Imports System.ComponentModel
<Represents(GetType(WorkerSettingsModePresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class WorkerSettingsModeView2
    Implements IView
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub


    ''' <summary>
    ''' The presenter is kept only as the DataContext, so the XAML bindings resolve against it.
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
