' WPF code-behind for the view of InheritedDirectoryNamePresenter. The presenter is kept as
' DataContext so the control's bindings resolve against it.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(InheritedDirectoryNamePresenter))>
Partial Public Class InheritedDirectoryNameView
    Inherits UserControl
    Implements IView

#Region "Public Types"
    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
#End Region

#Region "Public Subroutines"

    ''' <summary>
    ''' InitializeComponent loads the companion XAML markup. Named elements and bindings exist only
    ''' after it has run.
    ''' </summary>
    Public Sub New()
        ' Представление инициализируется.
        InitializeComponent()
    End Sub
#End Region
End Class
