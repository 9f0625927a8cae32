' Code-behind for the EpdmCommandTypeEditorPresenter view, marked for Light and Dark themes; it
' loads its XAML and exposes the presenter through DataContext.
Imports SolbeLia.ProfileEditor

<Interfaces.Application.Theme("Light")>
<Interfaces.Application.Theme("Dark")>
<Interfaces.Application.Represents(GetType(EpdmCommandTypeEditorPresenter))>
Partial Public Class EpdmCommandTypeView2
    Implements Interfaces.Application.IView

    Public Sub New()
        Me.InitializeComponent()
    End Sub

#Region "Presenter property"

    ''' <summary>
    ''' The getter converts the Object DataContext to IPresenter implicitly, so a DataContext
    ''' holding anything else throws InvalidCastException when read.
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
