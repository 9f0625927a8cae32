Imports SolbeLia.ProfileEditor
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Interaction logic for ListVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(ListVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class ListVariableTypeView2
    Implements Interfaces.Application.IView
    ''' <summary>
    ''' The presenter is stored only as DataContext, so the distinct-values checkbox binds to
    ''' it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    ''' <summary>
    ''' Named elements such as AllowOnlyDistinctValuesRadioButton exist only after
    ''' InitializeComponent runs.
    ''' </summary>
    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

End Class
