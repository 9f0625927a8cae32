Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(VariableTargetPresenter))>
Partial Public Class VariableTargetView
        Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    ''' <summary>
    ''' The presenter lives in DataContext, and child elements inherit it unless they set their own.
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
