Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik

''' <summary>
''' Declared as the view for CopyGridPresenter, in light and dark themes.
''' </summary>
<Represents(GetType(CopyGridPresenter))>
<Theme("Light")>
<Theme("Dark")> _
Public Class CopyGridView2
    Implements IView

    ''' <summary>
    ''' For usage tracking - to gather information about the most frequently
    ''' used obvevik.
    ''' </summary>
    Private _state As IDisposable

    ''' <summary>
    ''' The presenter whose ColumnsUpdated event currently refreshes the grid columns.
    ''' </summary>
    Private WithEvents _copyGridPresenter As CopyGridPresenter

    Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.

    End Sub

#Region "Properties"
    ''' <summary>
    ''' Gets or sets the presenter for this view.
    ''' </summary>
    ''' <value>The presenter for this view.</value>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

    Private Sub ItemGridView_Loaded(sender As Object, e As System.Windows.RoutedEventArgs) _
        Handles Me.Loaded

        ' Applies the current theme to this control once it has loaded.
        ThemeHelper.ApplyThemeTo(Me)
    End Sub

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) _
        Handles Me.IsVisibleChanged
        ' No usage tracking while hosted in the designer.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        If IsVisible Then
            ' Each visible period opens a usage scope for the table view tab, and hiding disposes
            ' it.
            _state = New UsageProxy.ObveVik6.TableViewTab
        Else
            If _state IsNot Nothing Then
                _state.Dispose()
                _state = Nothing
            End If
        End If
    End Sub

    ''' <summary>
    ''' Re-render the columns when the underlying variable set configurations change.
    ''' </summary>
    Private Sub CopyGridView_DataContextChanged(sender As Object,
                                               e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
        Dim copyGridPresenter = TryCast(Me.Presenter, CopyGridPresenter)
        ' Only a CopyGridPresenter raises ColumnsUpdated, so other presenters never refresh
        ' the grid columns.
        _copyGridPresenter = copyGridPresenter
    End Sub

    Private Sub Presenter_ColumnsUpdated() Handles _copyGridPresenter.ColumnsUpdated
        TableViewGridView.UpdateColumns()
    End Sub

End Class
