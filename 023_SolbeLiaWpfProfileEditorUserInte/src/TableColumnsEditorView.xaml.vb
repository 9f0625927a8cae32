' A WPF view linked by its attribute to TableColumnsEditorPresenter. The presenter sits in
' DataContext, so the XAML bindings act on it directly.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.TableColumnsEditorPresenter))> _
Partial Public Class TableColumnsEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' The presenter lives only in DataContext, so assigning either one changes the other.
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
