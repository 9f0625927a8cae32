' Hosts a grid bound to PrintGridPresenter and applies the theme on load. While the control is
' visible it holds a disposable TableViewTab object, which is disposed when the control hides.
' When DataContext becomes a PrintGridPresenter, the WithEvents field subscribes to its
' ColumnsUpdated event, so each change makes TableViewGridView rebuild its columns.
Imports System.ComponentModel
Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.ObveVik
Imports SolbeLia.Interfaces.Application

<Represents(GetType(PrintGridPresenter))>
<Theme("Light"),
Theme("Dark")>
Public Class PrintGridView2
    Implements IView

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return CType(Me.DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

    Public Sub New()
        InitializeComponent()
    End Sub

    Private Sub ItemGridView_Loaded(sender As Object, e As RoutedEventArgs) Handles Me.Loaded
        ThemeHelper.ApplyThemeTo(Me)
    End Sub

    ''' <summary>
    ''' Set only while the control is visible; each hide disposes and clears it.
    ''' </summary>
    Private _state As IDisposable

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Design-time rendering creates no state.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        If Me.IsVisible Then
            _state = New UsageProxy.ObveVik6.TableViewTab
        Else
            If _state IsNot Nothing Then _state.Dispose()
            _state = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Assigning this WithEvents field detaches the handler from the old presenter and attaches it
    ''' to the new one.
    ''' </summary>
    Private WithEvents _columnsSource As TableViewGridPresenter

    Private Sub ColumnsSource_ColumnsUpdated() Handles _columnsSource.ColumnsUpdated
        Me.TableViewGridView.UpdateColumns()
    End Sub

    Private Sub PrintGridView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Nothing for other presenter types or a cleared DataContext, so the previous handler is removed and none is added.
        Dim presenter = TryCast(Me.Presenter, PrintGridPresenter)
        If presenter IsNot Nothing Then
            ' Column changes rebuild the grid.
            _columnsSource = presenter
        Else
            _columnsSource = Nothing
        End If
    End Sub

End Class
