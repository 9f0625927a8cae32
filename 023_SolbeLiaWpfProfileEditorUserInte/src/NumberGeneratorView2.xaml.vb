' WPF user control that the attributes mark as the Light and Dark theme view for
' XmlNumberGeneratorEditorPresenter; it keeps its presenter in DataContext.
Imports System.Windows.Controls
Imports SolbeLia.Interfaces.Application
Imports SolbeLia.ProfileEditor

<Represents(GetType(XmlNumberGeneratorEditorPresenter))>
<Theme("Light")>
<Theme("Dark")>
Partial Public Class NumberGeneratorView2
    Inherits UserControl
    Implements IView

    Public Sub New()
        InitializeComponent()
    End Sub

    Public Property Presenter As IPresenter Implements IView.Presenter
        Get
            Return DirectCast(Me.DataContext, IPresenter)
        End Get
        Set(ByVal value As IPresenter)
            ' Storing the presenter as DataContext lets this control's XAML bindings resolve
            ' against it.
            Me.DataContext = value
        End Set

    End Property


End Class
