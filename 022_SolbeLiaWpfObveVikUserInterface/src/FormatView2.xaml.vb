' Code-behind for the format presenter's view. It does no work of its own beyond keeping the
' presenter as its DataContext, so XAML bindings resolve against it.
Imports System.Windows
Imports SolbeLia.Interfaces.Application



<RepresentsAttribute(GetType(SolbeLia.ObveVik.FormatPresenter))>
<ThemeAttribute("Light")>
<ThemeAttribute("Dark")>
Partial Public Class FormatView2
    Implements IView

    Sub New()
        ' This call is required by the designer.

        InitializeComponent()


    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DataContext
        End Get
        Set(value As IPresenter)
            DataContext = value
        End Set
    End Property
End Class
