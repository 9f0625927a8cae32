' View for ItemGridPresenter that holds the presenter in DataContext and, outside the designer,
' ties a TableViewTab object to the view's visibility. A new one is created each time the view
' becomes visible and is disposed when the view is hidden.
Imports System.ComponentModel
Imports System.Windows
Imports Syncfusion.UI.Xaml.TreeGrid
Imports SolbeLia.ObveVik.UsageProxy.ObveVik6
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Variables


''' <summary>
''' Interaction logic for ItemGridView.xaml
''' </summary>
<Interfaces.Application.RepresentsAttribute(GetType(ItemGridPresenter))>
Partial Public Class ItemGridView
    Implements Interfaces.Application.IView

    ''' <summary>
    ''' The TableViewTab for the current visible period; Nothing while the view is hidden.
    ''' </summary>
    Private _state As IDisposable

    Public Sub New()
        Me.InitializeComponent()
    End Sub

	Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
		Get
            Return CType(Me.DataContext, Interfaces.Application.IPresenter)
		End Get
		Set(ByVal value As Interfaces.Application.IPresenter)
            Me.DataContext = value
		End Set
    End Property

    Private Sub Administration_IsVisibleChanged(sender As Object, e As DependencyPropertyChangedEventArgs) Handles Me.IsVisibleChanged
        ' Design mode returns early, so the designer creates no TableViewTab.
        If DesignerProperties.GetIsInDesignMode(Me) Then Return
        If MyBase.IsVisible Then
            _state = New TableViewTab
        Else
            ' The check covers a hide with nothing created yet, and resetting to Nothing avoids
            ' disposing the same object twice.
            If Me._state IsNot Nothing Then
                Me._state.Dispose()
                Me._state = Nothing
            End If
        End If
    End Sub
End Class
