' WPF code-behind for the view of EpdmCardButtonSectionEditorPresenter. The presenter is kept as
' the control's DataContext, so the control's bindings read from it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(EpdmCardButtonSectionEditorPresenter))>
Partial Public Class EpdmCardButtonView
    Inherits UserControl
    Implements IView


#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is inherited from ancestors, so this can return a parent's object when
            ' no presenter was assigned here.
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public Subroutines"

    Public Sub New()
        ' Представление инициализируется.
        InitializeComponent()
    End Sub
#End Region
End Class
