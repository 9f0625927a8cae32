' Code-behind for PrintGridView, which keeps its PrintGridPresenter in DataContext. At run time it
' opens a TableViewTab when the view is shown and disposes it when hidden. It relays the
' presenter's ColumnsUpdated event to the grid's UpdateColumns.
Imports System.ComponentModel
Imports System.Windows
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.Wpf.UserInterface

<Represents(GetType(Global.SolbeLia.ObveVik.PrintGridPresenter))>
Public Partial Class PrintGridView
  Implements IView

  Public Property Presenter As IPresenter Implements IView.Presenter
    Get
      Return DataContext
    End Get
    Set(ByVal value As IPresenter)
      DataContext = value
    End Set
  End Property

  ''' <summary>
  ''' Set to a fresh TableViewTab on showing and reset to Nothing after disposal on hiding.
  ''' </summary>
  Private _state As IDisposable

  Public Sub New()
    InitializeComponent()
  End Sub

  Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
    ' Design mode bypasses this, so the designer never constructs a TableViewTab.
    If DesignerProperties.GetIsInDesignMode(Me) = False Then
      If IsVisible = True Then
        _state = New TableViewTab
      Else
        If _state IsNot Nothing Then
          _state.Dispose()
          _state = Nothing
        End If
      End If
    End If
  End Sub

  Private Sub PrintGridView_DataContextChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.DataContextChanged
    ' Unsubscribing the old presenter first keeps it from refreshing columns of a view it no
    ' longer backs.
    Dim oldPresenter = TryCast(e.OldValue, PrintGridPresenter)
    If oldPresenter IsNot Nothing Then
      RemoveHandler oldPresenter.ColumnsUpdated, AddressOf GridPresenter_ColumnsUpdated
    End If
    Dim gridPresenter = TryCast(Me.Presenter, PrintGridPresenter)
    If gridPresenter IsNot Nothing Then
      AddHandler gridPresenter.ColumnsUpdated, AddressOf GridPresenter_ColumnsUpdated
    End If
  End Sub

  ''' <summary>
  ''' Called for every ColumnsUpdated raised by the bound presenter.
  ''' </summary>
  Private Sub GridPresenter_ColumnsUpdated(sender As Object, e As EventArgs)
    Me.TableViewGridView.UpdateColumns()
  End Sub

End Class
