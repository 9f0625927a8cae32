' WPF code-behind for the view of InheritedFileNamePresenter. The presenter is kept as DataContext
' so the control's bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(InheritedFileNamePresenter))>
Partial Public Class InheritedFileNameView
    Inherits UserControl
    Implements IView


#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            ' DataContext is an inherited WPF property, so before a presenter is assigned this
            ' returns whatever an ancestor supplies.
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
