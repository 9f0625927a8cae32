' A WPF view tied by its attribute to TableItemReferencesEditorPresenter. The presenter is stored
' as DataContext, so every XAML binding targets that presenter.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.TableItemReferencesEditorPresenter))> _
Partial Public Class TableItemReferenceDefinitionsEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' This reads and writes DataContext directly, so setting DataContext elsewhere also swaps the
    ''' presenter.
    ''' </summary>
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set(value As IPresenter)
            Me.DataContext = value
        End Set
    End Property

#End Region

End Class
