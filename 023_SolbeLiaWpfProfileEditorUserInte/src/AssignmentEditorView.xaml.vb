' A WPF view linked by its attribute to AssignmentEditorPresenter; it keeps that presenter as its
' DataContext, so its XAML bindings read and write the presenter directly.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application

<RepresentsAttribute(GetType(SolbeLia.ProfileEditor.AssignmentEditorPresenter))> _
Partial Public Class AssignmentEditorView
    Inherits UserControl
    Implements IView

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()
    End Sub

#Region "IView Implementation"

    ''' <summary>
    ''' There is no backing field here. Presenter and DataContext are the same value, so assigning
    ''' either one changes both.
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
