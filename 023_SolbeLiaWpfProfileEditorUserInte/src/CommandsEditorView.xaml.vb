' A WPF view whose attribute names TableCommandsEditorPresenter; the presenter is kept as the
' DataContext, which is where its XAML bindings look.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.TableCommandsEditorPresenter))> _
Partial Public Class CommandsEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' This reads and writes DataContext itself, so the presenter and the binding source can never
    ''' differ.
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
