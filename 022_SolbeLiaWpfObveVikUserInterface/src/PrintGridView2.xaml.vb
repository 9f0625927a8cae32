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
    ''' Created when the view becomes visible; Nothing while hidden.
    ''' </summary>
    Private _state As IDisposable

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Nothing is created or disposed in the designer.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        If Me.IsVisible Then
            _state = New UsageProxy.ObveVik6.TableViewTab
        Else
            If _state IsNot Nothing Then _state.Dispose()
            _state = Nothing
        End If
    End Sub

    Private Sub PrintGridView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        ' Nothing for other presenter types or a cleared DataContext, so no handler is added.
        Dim presenter = TryCast(Me.Presenter, PrintGridPresenter)
        If presenter IsNot Nothing Then
            ' DirectCast throws unless the presenter is also a TableViewGridPresenter; column
            ' changes rebuild the grid.
            AddHandler DirectCast(presenter, TableViewGridPresenter).ColumnsUpdated, Sub(sender2, e2)
                                                                                         Me.TableViewGridView.UpdateColumns()
                                                                                     End Sub
        End If
    End Sub

End Class
