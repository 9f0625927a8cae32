' Code-behind for a WPF user control that shows a BOM group presenter, kept as its DataContext so
' XAML bindings resolve against it. A BomTab object lives only while the control is visible, and
' is disposed once the control hides.
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Interfaces.ObveVik
Imports System.ComponentModel
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6

<Represents(GetType(IBomGroupPresenter))>
Partial Public Class BomGroupView
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>
    ''' Holds the BomTab while visible, and Nothing otherwise.
    ''' </summary>
    Private _state As IDisposable

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' At design time no BomTab is created or disposed.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        If Me.IsVisible Then
            _state = New BomTab()
        ElseIf _state IsNot Nothing Then
            _state.Dispose()
            _state = Nothing
        End If
    End Sub

End Class
