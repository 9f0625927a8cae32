Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(FormatVariableTypeEditorPresenter))>
Partial Public Class FormatVariableTypeView
        Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.

        End Sub

    ''' <summary>
    ''' Storing the presenter in DataContext lets the XAML bind to its members without any
    ''' code-behind wiring.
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
