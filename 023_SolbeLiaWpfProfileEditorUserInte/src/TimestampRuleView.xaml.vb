' WPF code-behind for the view of TimestampRulePresenter. The presenter is held in DataContext and
' acts as the binding source.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Represents(GetType(TimestampRulePresenter))>
Partial Public Class TimestampRuleView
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
    ''' InitializeComponent loads the companion XAML markup, which must happen before any named
    ''' element is used.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
    End Sub

#End Region

End Class
