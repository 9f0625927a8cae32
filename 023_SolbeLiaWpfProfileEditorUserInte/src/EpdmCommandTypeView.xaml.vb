' WPF code-behind for the view of EpdmCommandTypeEditorPresenter. The presenter is stored in
' DataContext and serves as the binding source.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(EpdmCommandTypeEditorPresenter))>
Partial Public Class EpdmCommandTypeView
    Inherits UserControl
    Implements IView


#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            ' Setting DataContext makes the presenter the binding source for every child element
            ' that does not set its own DataContext.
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
