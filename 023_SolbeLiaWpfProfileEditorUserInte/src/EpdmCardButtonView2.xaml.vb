' Code-behind for a view that carries Light and Dark Theme attributes and a Represents attribute
' naming EpdmCardButtonSectionEditorPresenter; it only loads its XAML and keeps the presenter.
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmCardButtonSectionEditorPresenter))>
Partial Public Class EpdmCardButtonView2
    Implements Interfaces.Application.IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "Presenter property"

    ''' <summary>
    ''' The presenter is stored as the WPF DataContext, so the XAML's bindings, inherited by child
    ''' elements, resolve against it.
    ''' </summary>
    Public Property Presenter As Interfaces.Application.IPresenter Implements Interfaces.Application.IView.Presenter
        Get
            Return Me.DataContext
        End Get
        Set
            Me.DataContext = Value
        End Set
    End Property

#End Region

End Class
