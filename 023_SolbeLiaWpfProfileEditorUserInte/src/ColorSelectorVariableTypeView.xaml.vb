Imports System.Windows
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(ColorVariableTypeEditorPresenter))>
Partial Public Class ColorSelectorVariableTypeView
        Inherits UserControl
        Implements IView

        Public Sub New()

            ' This call is required by the designer.
            InitializeComponent()

            ' Add any initialization after the InitializeComponent() call.  

        End Sub

    ''' <summary>
    ''' Setting Presenter is what binds this view: DataContext carries it to every element declared
    ''' in the XAML.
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
