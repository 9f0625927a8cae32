' Code-behind for a WPF view that the attributes tie to the toggle presenter in Light and Dark
' themes; the presenter is kept as the DataContext, so the XAML bindings resolve against it.
Imports SolbeLia.ProfileEditor
Imports System.ComponentModel
Imports System.Diagnostics.CodeAnalysis

''' <summary>
''' Interaction logic for ToggleVariableTypeView2.xaml
''' </summary>
<Interfaces.Application.Represents(GetType(ToggleVariableTypeEditorPresenter))>
<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
Partial Public Class ToggleVariableTypeView2
    Implements Interfaces.Application.IView
    ''' <summary>
    ''' No separate field holds the presenter, so the view's DataContext is the only store.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As Interfaces.Application.IPresenter)
            DataContext = value
        End Set
    End Property

    Private ReadOnly Property TypedPresenter As ToggleVariableTypeEditorPresenter
        Get
            ' DirectCast throws InvalidCastException if another IPresenter type is assigned, and
            ' passes Nothing through.
            Return DirectCast(Presenter, ToggleVariableTypeEditorPresenter)
        End Get
    End Property

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub
End Class
