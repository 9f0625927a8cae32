Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(DimensionTextPresenter))>
Partial Public Class DimensionTextView
    Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.            

        End Sub

    ''' <summary>
    ''' The presenter and DataContext are the same object; setting either one changes what the
    ''' bindings read.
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
