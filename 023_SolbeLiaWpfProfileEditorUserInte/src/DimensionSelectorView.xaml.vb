Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionSelectorPresenter))>
Partial Public Class DimensionSelectorView
        Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.            

        End Sub

    ''' <summary>
    ''' Bindings in this view resolve against the presenter because it is stored as the DataContext.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(ByVal value As IPresenter)
            Me.DataContext = value
        End Set
    End Property
End Class
