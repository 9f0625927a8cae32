' Displays a dimension as a user control whose DataContext holds its presenter. A left mouse press
' anywhere on the control flips that presenter's IsActive flag, which requires the presenter to be
' a DimensionSelectorPresenter.
#Region " System Usage "

Imports System.Windows
Imports System.Windows.Controls
Imports System.Windows.Controls.Primitives
Imports System.Windows.Input
Imports System.Windows.Media.Animation

Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ObveVik
Imports SolbeLia.ObveVik.Api

#End Region
''' <summary>   View for a dimension. </summary>
<Represents(GetType(DimensionSelectorPresenter))> _
Public Class DimensionView
    Inherits UserControl
    Implements IView

#Region " Public Methods "

    ''' <summary>   Default constructor. </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

    ''' <summary>   Gets or sets the presenter. </summary>
    ''' <value> The presenter. </value>
    Public Property Presenter() As IPresenter Implements IView.Presenter
        Get
            Return CType(DataContext, IPresenter)
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property

#End Region

#Region " Private Methods "

    ''' <summary>
    ''' Preview events tunnel down from the root, so this runs before child controls see the press.
    ''' e.Handled is left unset, so the children still receive it.
    ''' </summary>
    Private Sub UserControl_PreviewMouseLeftButtonDown(sender As Object, e As MouseButtonEventArgs)
        ' The cast throws if the DataContext holds an object of another type.
        Dim selector As DimensionSelectorPresenter = CType(Me.DataContext, DimensionSelectorPresenter)
        selector.IsActive = Not selector.IsActive
    End Sub

#End Region

End Class
