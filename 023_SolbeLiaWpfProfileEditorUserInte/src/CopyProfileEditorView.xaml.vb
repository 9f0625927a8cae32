' A WPF view tied by its attribute to CopyProfileEditorPresenter. It holds its presenter as
' DataContext, so its XAML binds straight to it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.CopyProfileEditorPresenter))>
Partial Public Class CopyProfileEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' This has no separate storage, so changing DataContext anywhere replaces the presenter as
    ''' well.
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
